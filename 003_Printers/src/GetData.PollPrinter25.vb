' Polls one printer over SNMP, logs what it reads and hands the results to the class's persistence
' and alert routines. PollPrinter25 first sends one GET for seven identifiers taken from the
' resource table. It then makes further single-value queries through QueryValueText and
' QueryValueInt for page count, toner and drum. It fills the shared _reportLines and _detailLines
' buffers, stores supply levels, sets Alertas and Eventos, and writes inventory data. Option
' Strict Off is needed because the reply is held in an Object and read through late binding.
Option Strict Off
Option Explicit On

Imports TorneRo.Resources.Library.ResourcesManager
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Data.OleDb
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Resources
Partial Public Class GetData

    ''' <summary>
    ''' Reads identity, page count and black toner and drum levels for the printer at printerIp. It
    ''' relies on the instance fields _deviceName, _deviceSerial and _dh being set by the caller
    ''' beforehand.
    ''' </summary>
    Private Sub PollPrinter25(ByVal printerIp As String, ByVal community As String, ByVal versionName As String,
                       ByVal flag As Boolean)

        ' Only SnmpException is caught by this outer block; any other exception type leaves the
        ' method to its caller.
        Try

            _logger.TraceLog("Verifica informações da impressora " + printerIp, "GetData-CheckDeviceInfo")

            Dim response As Object
            Dim location As String
            Dim pageCount As Integer

            Dim deviceType As String

            Dim requestPdu As Pdu
            Dim systemValue As String
            Dim serialOid As String
            Dim serialNumber As String
            Dim versionText As String
            Dim modelName As String
            Dim typeCode As String
            Dim targetAddress As SnmpSharpNet.IpAddress
            Dim communityString As OctetString
            Dim target As UdpTarget
            Dim agentParams As AgentParameters
            Dim currentDate As String
            Dim startDate As String
            Dim decodedText1 As String
            Dim decodedText2 As String
            Dim currentDateTime As String

            Dim tonerField1 As String
            Dim tonerLevel As String
            Dim tonerField2 As String
            Dim tonerPercent As Integer
            Dim tonerColor As String
            Dim tonerType As String

            Dim drumLevel As String
            Dim drumField1 As String
            Dim drumField2 As String
            Dim drumPercent As Integer
            Dim drumColor As String
            Dim drumType As String

            ' The same community string and agent parameters serve the single bulk request below;
            ' later queries pass the raw community and version on to helper methods.
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' Read once here and passed unchanged to SaveInventoryReport at the end.
            Dim systemField1 As String = ResourceStrings.GetString(82439336)
            Dim systemField2 As String = ResourceStrings.GetString(82439333)

            ' The two timestamps are taken separately. currentDate uses a format from the
            ' resources and goes into report lines, while currentDateTime has a fixed month-first
            ' layout and goes to SaveSupplyLevel.
            currentDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            currentDateTime = Format(DateTime.Now, "MM/dd/yyyy HH:mm:ss")

            ' These buffers are class fields shared with other members, so each poll starts them
            ' empty and fills them only with this printer's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming let values such as " snmpv2" match the literals below.
            versionText = versionName.ToUpper().Trim()

            If versionText = "SNMPV1" Then
                agentParams.Version = SnmpVersion.Ver1
                response = New SnmpV1Packet
            ElseIf versionText = "SNMPV2" Then
                agentParams.Version = SnmpVersion.Ver2
                response = New SnmpV2Packet

            ElseIf versionText = "SNMPV3" Then
                agentParams.Version = SnmpVersion.Ver3
                response = New SnmpV3Packet
            End If

            'Instantiate an IpAddress object from a string
            targetAddress = New SnmpSharpNet.IpAddress(printerIp)

            'Instantiate a UdpTarget class with the agents ip address
            target = New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161,
                                                2000,
                                                1)

            requestPdu = New Pdu(PduType.Get)

            ' The order of these Add calls sets the reply indexes, so VbList(0) through VbList(6)
            ' below depend on it.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82339158))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))

            ' Finally closes the UDP target even when Request throws, before the exception reaches
            ' the outer SnmpException handler.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            _logger.TraceLog("Verifica informações da impressora " + printerIp, "GetData-GetDeviceTime")

            systemValue = response.VbList(0).Value.ToString

            _logger.TraceLog("Verifica informações da impressora " + printerIp, systemValue)

            serialOid = ResourceStrings.GetString(82335435)

            _logger.TraceLog("Verifica informações da impressora " + printerIp, serialOid)

            serialNumber = response.VbList(1).Value.ToString
            _logger.TraceLog("Verifica informações da impressora " + printerIp, serialNumber)

            modelName = response.VbList(2).Value.ToString
            _logger.TraceLog("Verifica informações da impressora " + printerIp, modelName)

            deviceType = String.Empty
            typeCode = response.VbList(3).Value.ToString
            ' Codes "1" to "5" map to fixed labels; any other value leaves deviceType empty.
            Select Case typeCode
                Case "1"
                    deviceType = "Undefined"
                Case "2"
                    deviceType = "Cash register"
                Case "3"
                    deviceType = "Digitizer"
                Case "4"
                    deviceType = "Gateway"
                Case "5"
                    deviceType = "Display Unit"
            End Select
            _logger.TraceLog("Verifica informações da impressora " + printerIp, deviceType)

            location = response.VbList(4).Value.ToString
            _logger.TraceLog("Verifica informações da impressora " + printerIp, location)

            ' A separate query for one value, outside the bulk request.
            startDate = QueryValueText(printerIp, community, versionName, ResourceStrings.GetString(82339095))

            _logger.TraceLog("Verifica informações da impressora " + printerIp, startDate)
            ' The leading "Hex: " text is removed so that only the hex digits reach HexToString.
            decodedText1 = HexToString(response.VbList(5).Value.ToString.Replace("Hex: ", String.Empty))

            _logger.TraceLog("Verifica informações da impressora " + printerIp, decodedText1)
            decodedText2 = HexToString(response.VbList(6).Value.ToString.Replace("Hex: ", String.Empty))

            _logger.TraceLog("Verifica informações da impressora " + printerIp, decodedText2)

            _logger.TraceLog("Verifica informações da impressora " + printerIp, "GetData-GetDevicePageCount")

            pageCount = QueryValueInt(printerIp, community, versionName, ResourceStrings.GetString(82338528))

            ' A device named exactly "V6" (case-sensitive) has its count re-read from another
            ' identifier. If that read fails, the error is ignored and the first count stays.
            Dim isV6 As Boolean = _deviceName.Equals("V6")


            If isV6 Then
                Try
                    pageCount = QueryValueInt(printerIp, community, versionName, ResourceStrings.GetString(82343991))
                Catch ex As Exception

                End Try

            End If
            ' One summary line per poll, tab-separated, with the literal "all" in the fifth column
            ' before the page count.
            _reportLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + currentDate + vbTab + location + vbTab + "all" + vbTab + CStr(pageCount))

            ' Toner and drum each get their own Try, so a failure in one is logged and the other
            ' is still read.
            Try
                tonerLevel = String.Empty
                tonerPercent = 0
                tonerType = String.Empty
                tonerField2 = String.Empty
                tonerField1 = String.Empty
                tonerColor = String.Empty

                tonerType = _dh.Toner
                tonerLevel = QueryValueText(printerIp, community, versionName, ResourceStrings.GetString(82442369))


                ' The level is computed as current over maximum times 100, as a Double that CInt
                ' rounds to even. For example, 3000/6000 gives 50, and 1/8 gives 12.5, which
                ' becomes 12. A zero maximum gives Infinity or NaN, so CInt throws, and the catch
                ' below logs it and skips this supply.
                tonerPercent = CInt((QueryValueInt(printerIp, community, versionName,
ResourceStrings.GetString(82442309)) / QueryValueInt(printerIp, community, versionName,
ResourceStrings.GetString(82442339))) * 100)
                tonerColor = _dh.Color_Black

                tonerField2 = String.Empty

                ' The columns follow the summary line's first four fields, then page count and the
                ' supply fields; tonerField1 and tonerField2 stay empty.
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + currentDate + vbTab + location + vbTab + CStr(pageCount) + vbTab + tonerLevel + vbTab + tonerField1 + vbTab + tonerField2 + vbTab + tonerType + vbTab + CStr(tonerPercent) + vbTab + tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDateTime, systemValue, serialOid, location, tonerType, tonerColor, tonerLevel, pageCount, tonerField1, tonerPercent)
            Catch exx As Exception
                _logger.TraceLog("Verifica informações da impressora " + printerIp, "GetData-GetDeviceConsumableData - Toner - " + exx.Message)
            End Try

            Try

                drumLevel = String.Empty
                drumField1 = String.Empty
                drumField2 = String.Empty
                drumType = String.Empty
                drumPercent = 0
                drumColor = String.Empty

                drumType = _dh.Drum_Photoconductor

                drumLevel = QueryValueText(printerIp, community, versionName, ResourceStrings.GetString(82442279))


                ' The drum uses the same ratio rule as the toner, with its own pair of
                ' identifiers.
                drumPercent = CInt((QueryValueInt(printerIp, community, versionName,
                    ResourceStrings.GetString(82442715)) / QueryValueInt(printerIp, community, versionName,
                    ResourceStrings.GetString(82442745))) * 100)


                drumColor = _dh.Color_Black

                drumField2 = String.Empty


                ' The line has the same column layout as the toner detail line, so both supplies
                ' sit in one table.
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + currentDate + vbTab + location + vbTab + CStr(pageCount) + vbTab + drumLevel + vbTab + drumField1 + vbTab + drumField2 + vbTab + drumType + vbTab + CStr(drumPercent) + vbTab + drumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDateTime, systemValue, serialOid, location, drumType, drumColor, drumLevel, pageCount, drumField1, drumPercent)
            Catch exx As Exception
                _logger.TraceLog("Verifica informações da impressora " + printerIp, "GetData-GetDeviceConsumableData - DrumPhotoconductor - " + exx.Message)
            End Try


            ' Both results are stored in class-level fields. The second call also receives
            ' location, name, serial and the page count read above.
            Alertas = GetDeviceAlerts(printerIp, community, versionName)

            Eventos = _deviceEvents.GetDeviceAlerts(printerIp, community, versionName, location, _deviceName, _deviceSerial, pageCount)


            Try


                ' Any exception from either save step is turned into an error-log block here
                ' instead of ending the poll.
                WriteXMLData(printerIp, community, versionName, serialOid, systemValue, location, currentDate)


                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, serialOid, systemValue, location, startDate,
                                        modelName, deviceType, decodedText1, decodedText2, printerIp, serialNumber, systemField1,
                                        systemField2)
            Catch exx As Exception
                ' Each error block in _errorLog is bracketed by blank entries and prefixed with a
                ' formatted time, then flushed through GravaLogError.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + vbTab +
                        "Info. Printer not found ")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                        ResourceStrings.GetString(82413964) + printerIp)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                        ResourceStrings.GetString(82413964) + exx.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This handler is reached for SNMP failures in the bulk request or in the query
            ' helpers. It writes the same bracketed block layout as the inner handler.
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + vbTab +
                    "Error in Get50Info_SNMP")
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                    ResourceStrings.GetString(82413964) + printerIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                    ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try


    End Sub

End Class
