' Polls one printer over SNMP and turns the answers into a summary line, per-supply detail lines
' and stored records. One Get request returns identity, status, model and page-count values, which
' are read back by position. Toner, drum and fuser levels are then fetched through QueryValueText
' and QueryValueInt, each in its own Try so one failed supply does not stop the others. Alerts and
' events are gathered next, and the poll ends with WriteXMLData followed by SaveInventoryReport.
' The shared lists _reportLines and _detailLines are cleared first, so afterwards they hold only
' this printer's lines.
Imports System.io
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Net
Imports SnmpSharpNet
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' Only SnmpException is caught at this level; any other exception raised outside the inner Try
    ''' blocks, such as a failed CInt on the page count, reaches the caller.
    ''' </summary>
    Private Sub QueryPrinter8(ByVal host As String, _
                    ByVal community As String, _
                    ByVal versionText As String, _
                    ByVal debugMode As Boolean)
        Try

            Dim requestPdu As Pdu
            Dim packet As Object
            Dim modelName As String
            Dim pageCount As Integer
            Dim timeStamp, statusCode, hostName, pr_serial_number_value, statusText As String
            Dim dateText As String
            Dim tonerId As String
            Dim tonerName As String
            Dim tonerLevel As Integer
            Dim tonerColor As String
            Dim drumId As String
            Dim drumName As String
            Dim drumLevel As Integer
            Dim drumColor As String
            Dim fuserId As String
            Dim fuserName As String
            Dim fuserLevel As Integer
            Dim fuserColor As String
            Dim tonerText1 As String
            Dim tonerText2 As String
            Dim drumText1 As String
            Dim drumText2 As String
            Dim fuserText1 As String
            Dim fuserText2 As String
            Dim hexStr1 As New OctetString(community)
            Dim Param As New AgentParameters(hexStr1)
            ' ending and fixedText are read once here and only passed through to
            ' SaveInventoryReport at the end.
            Dim ending As String = ResourceStrings.GetString(82439336)
            Dim fixedText As String = ResourceStrings.GetString(82437233)
            ' Two renderings of the same moment: timeStamp goes into every report, detail and
            ' inventory line, while dateText goes only to SaveSupplyLevel.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing here means lines from a previously polled printer never mix with this
            ' one's.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before matching, so the case and surrounding
            ' spaces of versionText do not matter; Param.Version is what Request uses to build the
            ' message.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim gs_target As New SnmpSharpNet.IpAddress(host)
            ' Agent port 161, a 2000 ms timeout and one retry.
            Dim gs_destination As New UdpTarget(gs_target, 161, 2000, 1)

            ' One Get carries all eighteen identifiers, and the response lists values in request
            ' order, so the indexes read below (0 for hostName, 17 for lastReading and so on)
            ' depend on the order of these Add calls.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335412))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439731))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340765))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340719))

            ' Close runs in Finally so the socket is released even when Request throws; the
            ' exception still travels on to the outer handler.
            Try
                packet = gs_destination.Request(requestPdu, Param)
            Finally
                gs_destination.Close()
            End Try

            hostName = packet.Pdu.VbList(0).Value.ToString
            ' This value comes from a resource string, not from the response.
            pr_serial_number_value = ResourceStrings.GetString(82335435)
            Dim deviceDescription As String = packet.Pdu.VbList(1).Value.ToString
            Dim deviceDescription2 As String = packet.Pdu.VbList(2).Value.ToString
            ' statusCode starts empty and stays empty when statusText matches none of the five
            ' cases below.
            statusCode = String.Empty
            statusText = packet.Pdu.VbList(3).Value.ToString
            Select Case statusText
                Case ResourceStrings.GetString(82437027)
                    statusCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusCode = ResourceStrings.GetString(82436943)
            End Select
            modelName = packet.Pdu.VbList(4).Value.ToString
            Dim lastReading As String = packet.Pdu.VbList(17).Value.ToString
            ' Every occurrence of one resource string is removed from the raw value text before
            ' HexToString converts what remains; index 6 gets the same treatment.
            Dim decodedText1 As String = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws if the value text is not numeric; that error is not an SnmpException, so
            ' it leaves this method.
            pageCount = CInt(packet.Pdu.VbList(16).Value.ToString)
            ' One summary line per poll, with fields joined by the same separator used in the
            ' detail lines, except the one placed before the page count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            ' Each field is reset at the top so a failure partway through carries nothing over;
            ' any exception, including a failed query, is logged with the host, this supply is
            ' skipped, and drum and fuser still run.
            Try
                tonerId = String.Empty
                tonerText1 = String.Empty
                tonerText2 = String.Empty
                tonerName = String.Empty
                tonerLevel = 0
                tonerColor = String.Empty
                tonerName = _dh.Toner
                tonerId = QueryValueText(host, community, versionText, ResourceStrings.GetString(82442369))
                ' Level is current over maximum as a percentage: 30 of 120 gives 0.25 * 100 = 25,
                ' and 1 of 3 gives 33.33, which CInt rounds to 33. Three separate queries run for
                ' this one value, and a zero maximum makes this line throw, sending control to the
                ' Catch below.
                tonerLevel = CInt(QueryValueInt(host, community, versionText, ResourceStrings.GetString(82442309)) / QueryValueInt(host, community, versionText, ResourceStrings.GetString(82442339)) * 100)
                tonerColor = _dh.Color_Black
                tonerText2 = String.Empty
                ' Field order is device name, serial, timestamp, model, page count, id, two text
                ' fields, name, level and color; both text fields stay empty for this supply.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & tonerId & ResourceStrings.GetString(82438990) & tonerText1 & ResourceStrings.GetString(82438990) & tonerText2 & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
                ' The detail line is added before saving, so if SaveSupplyLevel throws, the line
                ' stays in _detailLines while the Catch logs the error.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, hostName, pr_serial_number_value, modelName, tonerName, tonerColor, tonerId, pageCount, tonerText1, tonerLevel)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82340670) & host, ResourceStrings.GetString(82340654) & ex.Message)
            End Try
            Try
                drumId = String.Empty
                drumText1 = String.Empty
                drumText2 = String.Empty
                drumName = String.Empty
                drumLevel = 0
                drumColor = String.Empty
                drumName = _dh.Drum_Photoconductor
                drumId = QueryValueText(host, community, versionText, ResourceStrings.GetString(82442279))
                ' Same percentage rule as the toner, using the drum's own pair of identifiers.
                drumLevel = CInt(QueryValueInt(host, community, versionText, ResourceStrings.GetString(82442715)) / QueryValueInt(host, community, versionText, ResourceStrings.GetString(82442745)) * 100)
                drumColor = _dh.Color_Black
                drumText2 = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & drumId & ResourceStrings.GetString(82438990) & drumText1 & ResourceStrings.GetString(82438990) & drumText2 & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & drumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, hostName, pr_serial_number_value, modelName, drumName, drumColor, drumId, pageCount, drumText1, drumLevel)

            Catch ex As Exception
                ' Same logger call as the toner Catch, told apart only by its message-prefix
                ' resource.
                _logger.TraceLog(ResourceStrings.GetString(82340670) & host, ResourceStrings.GetString(82340609) & ex.Message)
            End Try
            Try
                fuserId = String.Empty
                fuserText1 = String.Empty
                fuserText2 = String.Empty
                fuserName = String.Empty
                fuserLevel = 0
                fuserColor = String.Empty
                fuserName = _dh.Fuser
                fuserId = QueryValueText(host, community, versionText, ResourceStrings.GetString(82437954))
                fuserLevel = CInt(QueryValueInt(host, community, versionText, ResourceStrings.GetString(82437894)) / QueryValueInt(host, community, versionText, ResourceStrings.GetString(82437924)) * 100)
                ' Unlike toner and drum, the fuser takes _dh.Color_Na as its color.
                fuserColor = _dh.Color_Na
                fuserText2 = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & fuserId & ResourceStrings.GetString(82438990) & fuserText1 & ResourceStrings.GetString(82438990) & fuserText2 & ResourceStrings.GetString(82438990) & fuserName & ResourceStrings.GetString(82438990) & fuserLevel & ResourceStrings.GetString(82438990) & fuserColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, hostName, pr_serial_number_value, modelName, fuserName, fuserColor, fuserId, pageCount, fuserText1, fuserLevel)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82340670) & host, ResourceStrings.GetString(82341093) & ex.Message)
            End Try
            ' Both alert calls sit outside any inner Try, so only an SnmpException from them is
            ' handled here; any other exception reaches the caller, and WriteXMLData is then not
            ' run.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, modelName, _deviceName, _deviceSerial, pageCount)
            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
            ' poll.
            Try
                WriteXMLData(host, community, versionText, pr_serial_number_value, hostName, modelName, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, pr_serial_number_value, hostName, modelName, lastReading, deviceDescription2, statusCode, decodedText1, decodedText2, host, deviceDescription, ending, fixedText)
            Catch ex As Exception
                ' The entry is framed by the same resource line before and after, each inner line
                ' is stamped with the current time in the timeStamp format, and GravaLogError is
                ' then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch dge As SnmpSharpNet.SnmpException
            ' Reached when the main request or any later call lets an SnmpException escape; the
            ' entry has the same framed layout as the one above, with its own message resource.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82341070))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & dge.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
