' Polls one printer over SNMP and turns the answers into report lines, per-toner supply records,
' alerts and an inventory entry. PollSnmpDevice4 first sends a single Get request, then reads
' individual values through QueryValueText and QueryValueInt. It fills the shared _reportLines and
' _detailLines lists and hands the values to SaveSupplyLevel, WriteXMLData and
' SaveInventoryReport. Failures are written as framed entries to _errorLog and flushed with
' GravaLogError. The supply and persistence stages each have their own handler, so a failure in
' one does not stop the other.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet

Partial Public Class GetData

    '
    ' Retrieve General Information, Serial and Toner Information
    '
    Private Sub PollSnmpDevice4(ByVal host As String, ByVal community As String, ByVal snmpVer As String, ByVal flag As Boolean)

        ' Only SnmpException is caught here. Any other exception from steps outside the inner Try
        ' blocks, such as the alert calls, propagates to the caller.
        Try
            '
            ' Variables
            '
            Dim communityString As OctetString
            Dim pdu As Pdu
            Dim v1Packet As SnmpV1Packet
            Dim v2Packet As SnmpV2Packet
            Dim v3Packet As SnmpV3Packet
            Dim agentParams As AgentParameters

            Dim readingTime As String
            Dim readingDate As String
            Dim deviceInfo As String
            Dim dataTag As String
            Dim statusText As String
            Dim printerName As String
            Dim lifeCount As Integer
            Dim remainingCount As Integer

            ' The same community string is also passed as plain text to every QueryValueText and
            ' QueryValueInt call below.
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These two values are not used until the final SaveInventoryReport call, where they
            ' are passed through unchanged.
            Dim recordKey1 As String = ResourceStrings.GetString(82443000)
            Dim recordKey2 As String = ResourceStrings.GetString(82437233)

            ' Both strings come from separate Date.Now calls. readingTime stamps report lines, XML
            ' and inventory rows; readingDate is only given to SaveSupplyLevel.
            readingTime = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            readingDate = Format(Date.Now, "yyyy-MM-dd")

            ' These lists are fields shared across the partial class. Clearing them first means
            ' they hold only this device's lines after the call. If the SNMP request below throws,
            ' they are left empty.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Prepare Initial Parameters to communicate with remote printer
            Select Case snmpVer.ToUpper.Trim
                ' The match runs on the trimmed, upper-cased text, so " v2" selects Ver2. Any
                ' other value leaves the version as the AgentParameters constructor set it.
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    v1Packet = New SnmpV1Packet
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    v2Packet = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    v3Packet = New SnmpV3Packet
            End Select

            Dim agentAddress As New IpAddress(host)
            ' Port 161 is the standard SNMP agent port. The timeout is 2000 ms with one retry.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            pdu = New Pdu(PduType.Get)
            ' The request carries 33 object identifiers, from standard printer and host-resources
            ' objects and a vendor enterprise subtree. Some of them come from the resource table.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6")
            pdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.3")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17")
            pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.10")
            pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.11")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.1")
            pdu.VbList.Add("1.3.6.1.2.1.43.18.1.1.2")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.11")
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.4")
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.5")
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.7")
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.13")
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.14")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.5")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.4")
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82439731))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.4.2.1.1")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.3")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.4")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.9")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.10")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.11")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.2.3.1.15")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.1.5")
            pdu.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.5.5.14.1.1")

            ' Send request
            Try
                ' If the agent does not answer within the timeout and retry, SnmpSharpNet throws
                ' SnmpException. The Finally still closes the socket, and control jumps to the
                ' outer handler, so nothing after this runs.
                target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each QueryValueText and QueryValueInt call passes host, community and version again,
            ' so every value below is a separate query rather than a read from the Get above.
            deviceInfo = QueryValueText(host, community, snmpVer, ResourceStrings.GetString(82386066))
            dataTag = ResourceStrings.GetString(82326873)
            Dim infoText1 As String = QueryValueText(host, community, snmpVer, ResourceStrings.GetString(82333059))
            Dim infoText2 As String = QueryValueText(host, community, snmpVer, ResourceStrings.GetString(82442456))

            _logger.TraceLog(String.Empty, "245")

            ' These two stay empty throughout and are only passed to SaveInventoryReport.
            Dim printstatus As String = String.Empty
            Dim printstatusdetail As String = String.Empty
            statusText = String.Empty
            ' The device status text is compared with five resource values and mapped to a
            ' matching label. An unmatched status leaves statusText empty.
            Select Case QueryValueText(host, community, snmpVer, "devStatus")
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
            printerName = QueryValueText(host, community, snmpVer, "sysName")
            Dim printerModel As String = QueryValueText(host, community, snmpVer, "devModel")
            ' This identifier also appears in the Get request. Its value is the base for the
            ' remaining and used counts.
            lifeCount = QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.10.2.1.4")
            Dim secondCount As Integer = QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.10.2.1.5")
            Dim thirdCount As Integer = QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.10.2.1.7")
            ' The .14 value is queried here and again for fourthCount. combinedCount adds the
            ' resource-named counter to it.
            Dim combinedCount As Integer = QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.10.2.1.14") + QueryValueInt(host, community, snmpVer, ResourceStrings.GetString(82329641))
            Dim fourthCount As Integer = QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.10.2.1.14")
            Dim supplyCount As Integer = QueryValueInt(host, community, snmpVer, ResourceStrings.GetString(82331204)) + QueryValueInt(host, community, snmpVer, "1.3.6.1.2.1.43.11.1.1.4")

            ' usedCount works out to thirdCount + fourthCount. For example, lifeCount 1000,
            ' thirdCount 200 and fourthCount 50 give remainingCount 750 and usedCount 250.
            remainingCount = lifeCount - (thirdCount + fourthCount)
            Dim usedCount As Integer = lifeCount - remainingCount

            ' Each line is deviceName;deviceSerial;readingTime;printerName, then a resource label
            ' and a number. The six lines come in a fixed order: life, used, remaining, second,
            ' combined, supply.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82436922) & lifeCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82443894) & usedCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82443870) & remainingCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82437538) & secondCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82437526) & combinedCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ResourceStrings.GetString(82437485) & supplyCount)

            _logger.TraceLog(String.Empty, ResourceStrings.GetString(82331162))

            ' GET SUPPLY INFORMATION
            Try
                ' Every toner step reads a serial, a maximum and a current value. The serial
                ' number of the printer, the toner model and the colour label come from _dh rather
                ' than from the device, and the cartridge type is fixed text.
                Dim toneroid As String = QueryValueText(host, community, snmpVer, "prtMarkerSuppliesSerialNumber")
                Dim printerserial As String = _dh.Spl_Serial_Doc
                Dim tonertype As String = "GARRIDOR CARTRIDGE TONER"
                Dim tonerModel As String = _dh.Toner
                Dim Maxvalue As Integer = QueryValueInt(host, community, snmpVer, "devColorToner1Max")
                Dim CurrentValue As Integer = QueryValueInt(host, community, snmpVer, "devColorToner1Current")
                ' With Option Strict Off, "/" yields a Double and the assignment rounds it to
                ' Integer with banker's rounding. For example, 37 / 200 * 100 = 18.5 becomes 18.
                ' If Maxvalue is 0, the quotient is infinite or NaN and the conversion throws
                ' OverflowException. The catch below then logs it and skips the remaining toners.
                Dim level As Integer = CurrentValue / Maxvalue * 100
                Dim color As String = _dh.Color_Cyan

                ' The detail line has the same leading four fields as the report lines. It is
                ' followed by lifeCount, the toner serial, the printer serial, type, model,
                ' percentage level and colour.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ";" & lifeCount & ";" & toneroid & ";" & printerserial & ";" & tonertype & ";" & tonerModel & ";" & level & ";" & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, dataTag, printerName, tonerModel, color, toneroid, remainingCount, printerserial, level)

                ' The toners are read in the order cyan, magenta, yellow, black. Each one adds
                ' exactly one detail line and makes one SaveSupplyLevel call.
                toneroid = QueryValueText(host, community, snmpVer, "devColorToner2Serial")
                printerserial = _dh.Spl_Serial_Doc
                tonertype = "GARRIDOR CARTRIDGE TONER"
                tonerModel = _dh.Toner
                Maxvalue = QueryValueInt(host, community, snmpVer, "devColorToner2Max")
                CurrentValue = QueryValueInt(host, community, snmpVer, "devColorToner2Current")
                level = CurrentValue / Maxvalue * 100
                color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ";" & lifeCount & ";" & toneroid & ";" & printerserial & ";" & tonertype & ";" & tonerModel & ";" & level & ";" & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, dataTag, printerName, tonerModel, color, toneroid, remainingCount, printerserial, level)

                toneroid = QueryValueText(host, community, snmpVer, "devColorToner3Serial")
                printerserial = _dh.Spl_Serial_Doc
                tonertype = "GARRIDOR CARTRIDGE TONER"
                tonerModel = _dh.Toner
                Maxvalue = QueryValueInt(host, community, snmpVer, "devColorToner3Max")
                CurrentValue = QueryValueInt(host, community, snmpVer, "devColorToner3Current")
                level = CurrentValue / Maxvalue * 100
                color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ";" & lifeCount & ";" & toneroid & ";" & printerserial & ";" & tonertype & ";" & tonerModel & ";" & level & ";" & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, dataTag, printerName, tonerModel, color, toneroid, remainingCount, printerserial, level)

                toneroid = QueryValueText(host, community, snmpVer, "devColorToner4Serial")
                printerserial = _dh.Spl_Serial_Doc
                tonertype = "GARRIDOR CARTRIDGE TONER"
                tonerModel = _dh.Toner
                ' For black, the current value comes from devPrintedMono rather than a
                ' devColorToner4 key, while the maximum still comes from devColorToner4Max.
                Maxvalue = QueryValueInt(host, community, snmpVer, "devColorToner4Max")
                CurrentValue = QueryValueInt(host, community, snmpVer, "devPrintedMono")
                level = CurrentValue / Maxvalue * 100
                color = _dh.Color_Black

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & readingTime & ";" & printerName & ";" & lifeCount & ";" & toneroid & ";" & printerserial & ";" & tonertype & ";" & tonerModel & ";" & level & ";" & color)
                ' This call passes lifeCount in the position where the three colour calls pass
                ' remainingCount.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, deviceInfo, dataTag, printerName, tonerModel, color, toneroid, lifeCount, printerserial, level)

            Catch ex As Exception

                ' Any exception in the four toner steps lands here. Lines and saves already made
                ' for earlier toners are kept. The poll then continues with alerts and
                ' persistence.
                _errorLog.Add("***************************************")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Supplies Not Found.")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("***************************************")
                GravaLogError()

            End Try


            ' Both results are assigned to members of the class. These calls sit outside the inner
            ' handlers, so a non-SNMP exception here skips the XML and inventory step.
            Alertas = GetDeviceAlerts(host, community, snmpVer)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVer, printerName, _deviceName, _deviceSerial, lifeCount)

            ' Update XML
            Try

                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory record
                ' is not saved and the handler below logs the failure.
                WriteXMLData(host, community, snmpVer, dataTag, deviceInfo, printerName, readingTime)

                SaveInventoryReport(_deviceName, _deviceSerial, readingTime, dataTag, deviceInfo, printerName, printerModel, infoText2, statusText, printstatus, printstatusdetail, host, infoText1, recordKey1, recordKey2)
            Catch ex As Exception
                _errorLog.Add("***************************************")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Erro ao atualizar o banco SQL.")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("***************************************")
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' This handler also records the host, so the log shows which printer failed to answer.
            _errorLog.Add("***************************************")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Verifique se o SNMP esta ativo na impressora.")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & host)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
            _errorLog.Add("***************************************")
            GravaLogError()
        End Try

    End Sub

End Class
