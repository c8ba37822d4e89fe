' Polls a printer over SNMP and turns the answers into report lines, supply-level records, alerts
' and an inventory report. PollPrinter17 sends one Get request for a fixed set of OIDs and reads
' the response by position. It then clears and refills the shared _reportLines and _detailLines
' lists and passes the values on to SaveSupplyLevel, GetDeviceAlerts, _deviceEvents, WriteXMLData
' and SaveInventoryReport. QueryCounters runs a smaller Get for one toner and appends a single
' line to _detailLines, which stays there until PollPrinter17 clears the list again. PollPrinter17
' reports failures to _errorLog and then calls GravaLogError, while QueryCounters reports them
' through _logger.
Imports System.Management
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports SnmpSharpNet
#If Not FWClassLib20 Then
Imports TorneRo.Resources.Library
#End If

Partial Public Class GetData

    ''' <summary>
    ''' Reads a printer's counters, status, waste and toner values in one SNMP Get and records them.
    ''' SNMP errors are logged here, but any other exception raised outside the two inner Try blocks
    ''' leaves the method.
    ''' </summary>
    Private Sub PollPrinter17(ByVal printerIp As String, ByVal community As String, ByVal versionText As String, ByVal keepSerial As Boolean)

        Try
            ' Declared as Object so that VbList on the response is reached through late binding.
            ' The packet built in the version Select is replaced by the result of target.Request,
            ' so only the version set on agentParams carries forward.
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim assetText, dateStamp, newAlert, statusCode As String
            Dim agentParams As AgentParameters
            Dim supplyLevel As Integer
            Dim serialNumber, pageCount, tonerName, tonerColorText, tonerType As String
            Dim tonerPercent As Integer
            Dim tonerColor As String

            Dim communityString As OctetString = New OctetString(community)

            ' Define SNMP agent parameters class
            agentParams = New AgentParameters(communityString)

            ' These two values are only passed on to SaveInventoryReport.
            Dim modelPrefix As String = ResourceStrings.GetString(82439336)
            Dim oidPrefix As String = ResourceStrings.GetString(82437233)
            ' The same moment in two formats: dateStamp goes into the report lines and SaveInventoryReport, and
            ' timestamp goes to SaveSupplyLevel.
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Limpar arrays de alertas e toner
            _reportLines.Clear()
            ' Both lists are shared class state. Clearing them here makes each poll start from
            ' empty, and it also drops lines that QueryCounters appended earlier.
            _detailLines.Clear()

            ' Definir o tipo de SNMP que será usando
            Select Case versionText.ToUpper().Trim()
                ' The version text is upper-cased and trimmed before matching. If no case matches,
                ' agentParams keeps the version it was constructed with and packet stays Nothing
                ' until the request result replaces it.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            ' Adicionar o IP da impressora
            Dim snmpIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(printerIp)

            ' Com o IP, criar um objeto UDP que será enviada a solicitação SNMP
            Dim target As UdpTarget = New UdpTarget(CType(snmpIp, System.Net.IPAddress), 161, 2000, 1)

            ' The UdpTarget above sends to port 161 with a 2000 ms timeout and one retry.
            requestPdu = New Pdu(PduType.Get)

            ' The order of these fifteen OIDs fixes the response positions read below: 0 serial, 1
            ' life count, 2 color points, 3 status code, 4 asset text, 5 service status, 6 and 7
            ' hex-encoded texts, 8 supply level, 9 to 11 waste values, 12 toner name, 13 toner
            ' maximum, 14 toner level. Inserting or reordering an OID shifts every later index.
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
                packet = target.Request(requestPdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws.
                target.Close()
            End Try

            ' Get the values of OIDs (objIndex)
            serialNumber = packet.VbList.Item(0).Value.ToString()
            ' The page count is a fixed resource value and is not read from the device. It flows
            ' unchanged into SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            pageCount = ResourceStrings.GetString(82326873)
            Dim lifeCount As String = packet.VbList.Item(1).Value.ToString()
            Dim colorPoints As String = packet.VbList.Item(2).Value.ToString()

            newAlert = String.Empty

            statusCode = packet.VbList.Item(3).Value.ToString()
            ' Each of the five known codes maps to its own alert text, and an unrecognised code
            ' leaves newAlert empty.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    newAlert = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    newAlert = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    newAlert = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    newAlert = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    newAlert = ResourceStrings.GetString(82436943)
            End Select

            assetText = packet.VbList.Item(4).Value.ToString()
            Dim serviceStatus As String = packet.VbList.Item(5).Value.ToString()

            ' A resource-defined substring is stripped from the value text before HexToString
            ' decodes it.
            Dim serviceText As String = HexToString(packet.VbList.Item(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim statusText As String = HexToString(packet.VbList.Item(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws if a value is not numeric. That exception is not an SnmpException, so it
            ' escapes this method instead of being logged.
            supplyLevel = CInt(packet.VbList.Item(8).Value.ToString())
            Dim wasteCyan As Integer = CInt(packet.VbList.Item(9).Value.ToString())
            Dim wasteMagenta As Integer = CInt(packet.VbList.Item(10).Value.ToString())
            Dim wasteYellow As Integer = CInt(packet.VbList.Item(11).Value.ToString())

            ' The four report lines share a prefix of device name, device serial, date stamp and
            ' asset text, joined by the same delimiter. Each line ends with its own label and one
            ' supply or waste value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82436922) & CStr(supplyLevel))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82437538) & CStr(wasteCyan))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82437526) & CStr(wasteMagenta))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82437485) & CStr(wasteYellow))

            ' Grava as informações de Toner
            Try
                ' Any error in this block is logged, and polling then continues with alerts and
                ' the inventory report.
                tonerName = packet.VbList.Item(12).Value.ToString()
                tonerColorText = String.Empty
                Dim tonerState As String = String.Empty
                tonerType = _dh.Toner
                ' Level is divided by maximum and scaled to a percentage. VB's / operator yields a
                ' Double, so the fraction survives until CInt rounds it: level 1800 and maximum
                ' 2400 give 0.75 * 100 = 75. A maximum of zero produces Infinity or NaN, which
                ' makes CInt raise OverflowException, and the Catch below records it.
                tonerPercent = CInt(CInt(packet.VbList.Item(14).Value.ToString()) / CInt(packet.VbList.Item(13).Value.ToString()) * 100)
                tonerColor = _dh.Color_Black
                ' tonerColorText and tonerState are empty here, and the color is fixed to black.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & _
                       tonerName & ResourceStrings.GetString(82438990) & tonerColorText & ResourceStrings.GetString(82438990) & tonerState & ResourceStrings.GetString(82438990) & tonerType & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, timestamp, serialNumber, pageCount, assetText, tonerType, tonerColor, tonerName, supplyLevel, tonerColorText, tonerPercent)

            Catch ex As Exception
                ' Falha ao gravar as informações de toner
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Entries are stamped in the same format as dateStamp and framed by a marker line
                ' before and after. GravaLogError then writes them out.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are gathered whether or not the toner step failed, and both
            ' receive the same IP, community and version text.
            Alertas = GetDeviceAlerts(printerIp, community, versionText)

            Eventos = _deviceEvents.GetDeviceAlerts(printerIp, community, versionText, assetText, _deviceName, _deviceSerial, supplyLevel)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error log records the failure.
                WriteXMLData(printerIp, community, versionText, pageCount, serialNumber, assetText, dateStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, dateStamp, pageCount, serialNumber, assetText, serviceStatus, colorPoints, newAlert, serviceText, statusText, printerIp, lifeCount, modelPrefix, oidPrefix)

            Catch ex As Exception
                ' Falha em gravar as novas informações
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException raised by the SnmpSharpNet request is handled here. The log
            ' includes the printer IP so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Fetches one toner's name, maximum and current level with a three-OID SNMP Get, then records
    ''' a detail line and a supply-level entry. The caller supplies the OIDs and both the black and
    ''' color levels, and tonerColor decides which level is used.
    ''' </summary>
    Private Sub QueryCounters(ByVal printerIp As String, ByVal community As String, ByVal versionText As String, ByVal dateStamp As String, ByVal blackLevel As Integer, ByVal colorLevel As Integer, ByVal nameOid As String, ByVal maxOid As String, ByVal levelOid As String, ByVal tonerType As String, ByVal tonerColor As String, ByVal serialNumber As String, ByVal pageCount As String, ByVal deviceSerial As String, ByVal assetText As String)

        Try
            Dim response As Object
            Dim agentParams As AgentParameters
            Dim requestPdu As Pdu
            Dim tonerName As String
            Dim tonerPercent, tonerLevel As Integer
            Dim dateText, tonerColorText, tonerTypeText, tonerColorName As String

            Dim communityString As OctetString = New OctetString(community)

            ' Define SNMP agent parameters class
            agentParams = New AgentParameters(communityString)
            dateText = dateStamp

            ' Definir o tipo de SNMP que será usando
            Select Case versionText.ToUpper().Trim()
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

            ' Adicionar o IP da impressora
            Dim snmpIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(printerIp)

            ' Com o IP, criar um objeto UDP que será enviada a solicitação SNMP
            Dim target As UdpTarget = New UdpTarget(CType(snmpIp, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)
            ' Response positions follow this order: 0 name, 1 maximum, 2 level. When maxOid equals
            ' levelOid, the same OID is requested twice.
            requestPdu.VbList.Add(nameOid)
            requestPdu.VbList.Add(maxOid)
            requestPdu.VbList.Add(levelOid)
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' tonerColor must not be Nothing, because Equals is called on it outside the inner
            ' Try. Any of the three listed colors selects blackLevel, and every other color
            ' selects colorLevel.
            Dim isBlack As Boolean = tonerColor.Equals(_dh.Color_Black) Or tonerColor.Equals(_dh.Color_Black_K2) Or tonerColor.Equals(_dh.Color_Na)
            If isBlack Then
                tonerLevel = blackLevel
            Else
                tonerLevel = colorLevel
            End If

            ' Set before the Try so that the Catch can still log a name when reading position 0
            ' fails.
            tonerName = String.Empty

            Try
                tonerName = response.VbList.Item(0).Value.ToString() ' Nome do Toner

                Dim tonerState As String = String.Empty
                tonerColorText = String.Empty
                tonerTypeText = tonerType ' Tipo do Toner

                tonerColorName = tonerColor
                tonerPercent = 0

                ' When the two OIDs are equal, the level value is used directly as the percentage.
                ' For example, separate OIDs with maximum 2400 and level 600 give 25, while a
                ' shared OID returning 37 gives 37. In the division case, a zero maximum makes
                ' CInt throw OverflowException, which the Catch logs.
                Dim hasMaxOid As Boolean = maxOid <> levelOid
                If hasMaxOid Then
                    tonerPercent = CInt(CInt(response.VbList.Item(2).Value.ToString()) / CInt(response.VbList.Item(1).Value.ToString()) * 100)
                Else
                    tonerPercent = CInt(response.VbList.Item(2).Value.ToString())
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & assetText & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & _
                       tonerName & ResourceStrings.GetString(82438990) & tonerColorText & ResourceStrings.GetString(82438990) & tonerState & ResourceStrings.GetString(82438990) & tonerTypeText & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColorName)

                ' The caller's dateStamp goes both into the detail line and to SaveSupplyLevel,
                ' and tonerLevel is the black or color level chosen above.
                SaveSupplyLevel(_deviceName, deviceSerial, dateText, serialNumber, pageCount, assetText, tonerTypeText, tonerColorName, tonerName, tonerLevel, tonerColorText, tonerPercent)

            Catch exx As Exception
                ' The three trace entries share a title built from the serial number and asset
                ' text. Their details hold the toner name with its color, the serial with the
                ' asset text, and the exception message.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & serialNumber & ResourceStrings.GetString(82413855) & assetText, ResourceStrings.GetString(82438937) & tonerName & ResourceStrings.GetString(82414465) & tonerColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & serialNumber & ResourceStrings.GetString(82413855) & assetText, ResourceStrings.GetString(82439418) & serialNumber & ResourceStrings.GetString(82414465) & assetText)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & serialNumber & ResourceStrings.GetString(82413855) & assetText, exx.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures here are only traced: nothing is added to _errorLog and GravaLogError
            ' is not called.
            _logger.TraceLog(ResourceStrings.GetString(82408284), ResourceStrings.GetString(82439368) & ex.Message)
        End Try

    End Sub

 End Class
