' Polls one printer over SNMP and turns its readings into report lines, per-supply detail lines,
' saved supply levels and an inventory record, with one routine for a single-toner device, one for
' a four-colour device and one for a device that also reports waste toner, drums, developers and
' fuser. Each routine clears the shared _reportLines and _detailLines buffers and reads identity,
' status and counters. It then appends report lines prefixed with _deviceName, _deviceSerial,
' timestamp and model and records each supply. Finally it fetches alerts into Alertas and Eventos
' and calls WriteXMLData and then SaveInventoryReport. The order matters: the buffers are emptied
' before anything is appended, and the alert calls and writes come after the counter reads because
' they need model and totalCount.
#Region "Imports"

Imports TorneRo.Resources.Library

#End Region

Partial Public Class GetData


    '**************************************************************************************************************************************************
    '* Name                 : ReportSuppliesBasic
    '* Description          : Verifica Equipamentos
    '**************************************************************************************************************************************************
    Private Sub ReportSuppliesBasic(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal extended As Boolean)

        ' Everything in this Try is covered by a handler that catches only
        ' SnmpSharpNet.SnmpException. Any other exception raised outside the inner Try blocks
        ' leaves the method to its caller, for example one from a counter query or an alert call.
        Try

            '** Definitions
            Dim status As String
            Dim model As String
            Dim timestamp As String
            Dim totalCount As Integer

            Dim sourceCode As String
            Dim groupCode As String

            Dim supplyLevel As Integer
            Dim count1 As Integer
            Dim count2 As Integer
            Dim count3 As Integer
            Dim supplyDescription As String
            Dim supplyInfo As String
            Dim supplyType As String
            Dim supplyColor As String

            '** Constants
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            ' reportOption1 and reportOption2 are passed unchanged as the last two
            ' SaveInventoryReport arguments. ReportSuppliesFourColor takes its first option from a
            ' different resource, while ReportSuppliesFull uses the same pair as here.
            Dim reportOption2 As String = ResourceStrings.GetString(82437233)

            '** Initializations
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' timestamp and readingKey both come from DateTime.Now but use different format
            ' resources. timestamp goes into every report and detail line and into
            ' SaveInventoryReport, while readingKey goes only to SaveSupplyLevel. They are two
            ' separate reads of Now, so they can differ by the time between the two statements.
            Dim readingKey As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The two line buffers are shared class state. Clearing them first means each poll
            ' holds only this device's lines, and if an SnmpException aborts the method later they
            ' stay empty or partly filled.
            _reportLines.Clear()
            _detailLines.Clear()

            ' sourceCode comes from a different resource in each of the three routines, whereas
            ' groupCode comes from the same resource in all of them. Both are passed to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            sourceCode = ResourceStrings.GetString(82424955)
            groupCode = ResourceStrings.GetString(82433345)

            ' extraInfo and description are read from the device only to be handed to
            ' SaveInventoryReport at the end.
            Dim extraInfo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82345200))
            Dim description As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))

            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            ' Five specific raw status values are each replaced with a matching resource text. Any
            ' other value is kept exactly as read, and the result is what SaveInventoryReport
            ' receives.
            Select Case status

                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)

            End Select

            ' model is read before any output is built because every report line, every detail
            ' line, the second alert call and both writes carry it.
            model = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            ' emptyText is always String.Empty and fills one fixed position in the
            ' SaveInventoryReport argument list.
            Dim emptyText As String = String.Empty
            ' Each decoded value is read as text and has every occurrence of one resource
            ' substring removed. The remainder is handed to HexToString, and the result is used
            ' only by SaveInventoryReport.
            Dim decodedValue1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Five counters are read with QueryValueInt. count1, count2 and count3 make up
            ' totalCount, while count4 and count5 are only reported.
            count1 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345044))
            count2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342855))
            Dim count4 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342111))
            Dim count5 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345430))

            ' In this routine totalCount is never read from the device; it is the sum of three
            ' counters, e.g. count1 100 plus count2 20 plus count3 5 gives 125.
            count3 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342800))

            '** Send Output
            totalCount = count1 + count2 + count3

            ' Every report line has the same shape: device name, serial, timestamp and model
            ' joined by one separator resource, then a per-counter label resource and the number.
            ' Only the label and the value change from line to line. The order here is total,
            ' count2, count1, count3, count4, count5.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & count2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & count1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437499) & count3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & count4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & count5)

            ' This Catch is empty, so any failure while reading or saving the supply is dropped
            ' without a log entry. Execution then continues to the alert calls and the writes.
            Try

                supplyDescription = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                supplyInfo = String.Empty
                Dim supplyNote As String = String.Empty

                ' Type and colour come from _dh rather than from the device; only the description
                ' and the level are queried.
                supplyType = _dh.Toner
                supplyLevel = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                supplyColor = _dh.Color_Black

                'Force Black if Black = -3
                If supplyLevel.Equals(-3) = True Then supplyLevel = 1

                ' Because -3 has just been rewritten to 1, -3 never reaches the detail line or
                ' SaveSupplyLevel; other negative readings such as -2 pass through unchanged. The
                ' detail line extends the report prefix with totalCount, description, the empty
                ' info and note fields, type, level and colour, all joined by the same separator
                ' resource.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' SaveSupplyLevel receives readingKey rather than timestamp, and totalCount as the
                ' counter for this supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingKey, sourceCode, groupCode, model, supplyType, supplyColor, supplyDescription, totalCount, supplyInfo, supplyLevel)

            Catch

            End Try

            '** Get Device Alerts
            Alertas = GetDeviceAlerts(ip, community, version)
            ' Two different alert calls are made: GetDeviceAlerts on this class fills Alertas, and
            ' _deviceEvents.GetDeviceAlerts fills Eventos. The second call also receives model,
            ' name, serial and totalCount, so it must follow the counter reads.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, model, _deviceName, _deviceSerial, totalCount)

            '** Write Data
            Try

                ' Both writes share one Try. If WriteXMLData throws, SaveInventoryReport is skipped
                ' for this poll and only the error block is logged.
                WriteXMLData(ip, community, version, groupCode, sourceCode, model, timestamp)
                ' SaveInventoryReport receives the mapped status, the decoded values and extraInfo
                ' exactly as read. ReportSuppliesFull instead passes an empty status and replaces
                ' commas in those text fields.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, groupCode, sourceCode, model, emptyText, description, status, decodedValue1, decodedValue2, ip, extraInfo, reportOption1, reportOption2)

            Catch ex As Exception

                ' A write failure appends a four-line block: a separator, a timestamped message,
                ' the timestamped exception message and a closing separator. Unlike the
                ' SnmpException block below, it carries no IP. GravaLogError is called after the
                ' block is appended.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' An SnmpException from anywhere in the outer Try ends up here, and whatever had not
            ' yet run is skipped, including the alert calls and the writes for this device. The
            ' block adds a timestamped IP line between the message and the exception text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


    '**************************************************************************************************************************************************
    '* Name                 : ReportSuppliesFourColor
    '**************************************************************************************************************************************************
    Private Sub ReportSuppliesFourColor(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal extended As Boolean)

        ' Follows the same flow as ReportSuppliesBasic, with three differences. totalCount is read
        ' directly from the device, a second counter is built as a sum, and each of the four toner
        ' colours is recorded in its own Try, so a failing colour does not stop the next one.
        Try

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82424846), ResourceStrings.GetString(82339181))

            '** Definitions
            Dim model As String
            Dim timestamp As String
            Dim status As String
            Dim totalCount As Integer

            Dim sourceCode As String
            Dim groupCode As String
            Dim readingKey As String

            Dim combinedCount As Integer
            Dim cyanLevel As Integer
            Dim magentaLevel As Integer
            Dim yellowLevel As Integer
            Dim blackLevel As Integer

            Dim cyanDescription As String
            Dim cyanInfo As String
            Dim cyanType As String
            Dim cyanColor As String

            Dim magentaDescription As String
            Dim magentaInfo As String
            Dim magentaType As String
            Dim magentaColor As String

            Dim yellowDescription As String
            Dim yellowInfo As String
            Dim yellowType As String
            Dim yellowColor As String

            Dim blackDescription As String
            Dim blackInfo As String
            Dim blackType As String
            Dim blackColor As String

            '** Set Constants
            Dim reportOption1 As String = ResourceStrings.GetString(82443000)
            Dim reportOption2 As String = ResourceStrings.GetString(82437233)

            '** Initializations
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readingKey = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing the buffers before the first query keeps lines from a previous device out
            ' of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' sourceCode is the same resource used as the first TraceLog argument above.
            sourceCode = ResourceStrings.GetString(82424846)
            groupCode = ResourceStrings.GetString(82433345)

            Dim extraInfo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82345200))
            Dim description As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))

            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            ' These are the same five value-to-text pairs as in ReportSuppliesBasic, and unmatched
            ' values are again kept as read.
            Select Case status

                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)

            End Select

            model = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            Dim emptyText As String = String.Empty
            Dim decodedValue1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Here totalCount is a single counter read from the device, using the same identifier
            ' as ReportSuppliesFull.
            totalCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

            ' combinedCount adds three separately read counters, e.g. 40 + 10 + 5 gives 55. It
            ' gets its own report line and is passed to SaveSupplyLevel for cyan, magenta and
            ' yellow. Its first term is read with the identifier ReportSuppliesFull uses for
            ' count2.
            combinedCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342247)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82342558)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82342507))
            Dim count1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345173))
            Dim count2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342111))
            Dim count3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345430))

            '** Send OutPut

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalCount)
            ' Five report lines follow in the order total, count1, combinedCount, count2, count3.
            ' count2 and count3 use the same identifiers and labels that ReportSuppliesBasic uses
            ' for its count4 and count5.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & count1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & combinedCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & count2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & count3)

            ' The cyan block has an empty Catch, so a cyan failure leaves no log entry, whereas
            ' the magenta, yellow and black blocks below log theirs.
            Try

                ' Each colour reads its own description and level identifiers but shares
                ' readingKey, sourceCode, groupCode and the Toner type with the other colours, so
                ' all four are saved under one reading.
                cyanDescription = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                cyanInfo = String.Empty
                Dim cyanNote As String = String.Empty

                cyanType = _dh.Toner

                cyanLevel = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                cyanColor = _dh.Color_Cyan

                'Force Cyan if Cyan = -3
                If cyanLevel.Equals(-3) = True Then cyanLevel = 1

                ' Detail lines carry totalCount even though the SaveSupplyLevel call below
                ' receives combinedCount for this colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & cyanDescription & ResourceStrings.GetString(82438990) & cyanInfo & ResourceStrings.GetString(82438990) & cyanNote & ResourceStrings.GetString(82438990) & cyanType & ResourceStrings.GetString(82438990) & cyanLevel & ResourceStrings.GetString(82438990) & cyanColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, readingKey, sourceCode, groupCode, model, cyanType, cyanColor, cyanDescription, combinedCount, cyanInfo, cyanLevel)

            Catch

            End Try

            '** Send OutPut
            Try

                ' In every colour block, info and note are always empty strings; only description
                ' and level come from the device.
                magentaDescription = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279))
                magentaInfo = String.Empty
                Dim magentaNote As String = String.Empty

                magentaType = _dh.Toner

                magentaLevel = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715))
                magentaColor = _dh.Color_Magenta

                'Force Magenta if Magenta = -3
                If magentaLevel.Equals(-3) = True Then magentaLevel = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & magentaDescription & ResourceStrings.GetString(82438990) & magentaInfo & ResourceStrings.GetString(82438990) & magentaNote & ResourceStrings.GetString(82438990) & magentaType & ResourceStrings.GetString(82438990) & magentaLevel & ResourceStrings.GetString(82438990) & magentaColor)

                ' Magenta, like cyan and yellow, is saved with combinedCount as its counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingKey, sourceCode, groupCode, model, magentaType, magentaColor, magentaDescription, combinedCount, magentaInfo, magentaLevel)

            Catch ex As Exception

                ' Each colour failure appends a five-line block: separator, timestamped message,
                ' timestamped IP, timestamped exception message, separator. The message resource
                ' is the same for magenta, yellow and black.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '** Send OutPut
            Try

                yellowDescription = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954))
                yellowInfo = String.Empty
                Dim yellowNote As String = String.Empty
                yellowType = _dh.Toner
                ' Yellow's level uses its own identifier, and the -3 rule below applies in the
                ' same way as for the other colours.
                yellowLevel = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894))
                yellowColor = _dh.Color_Yellow

                'Force Yellow if Yellow = -3
                If yellowLevel.Equals(-3) = True Then yellowLevel = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & yellowDescription & ResourceStrings.GetString(82438990) & yellowInfo & ResourceStrings.GetString(82438990) & yellowNote & ResourceStrings.GetString(82438990) & yellowType & ResourceStrings.GetString(82438990) & yellowLevel & ResourceStrings.GetString(82438990) & yellowColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, readingKey, sourceCode, groupCode, model, yellowType, yellowColor, yellowDescription, combinedCount, yellowInfo, yellowLevel)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '** Send OutPut
            Try

                blackDescription = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932))
                blackInfo = String.Empty
                Dim blackNote As String = String.Empty
                blackType = _dh.Toner
                blackLevel = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856))
                blackColor = _dh.Color_Black

                'Force Black if Black = -3
                If blackLevel.Equals(-3) = True Then blackLevel = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & blackDescription & ResourceStrings.GetString(82438990) & blackInfo & ResourceStrings.GetString(82438990) & blackNote & ResourceStrings.GetString(82438990) & blackType & ResourceStrings.GetString(82438990) & blackLevel & ResourceStrings.GetString(82438990) & blackColor)

                ' Black is the only colour whose SaveSupplyLevel call passes totalCount rather
                ' than combinedCount. With totalCount 1200 and combinedCount 55, black is saved
                ' with 1200 and the other three colours with 55.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingKey, sourceCode, groupCode, model, blackType, blackColor, blackDescription, totalCount, blackInfo, blackLevel)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '** Get Device Alerts
            Alertas = GetDeviceAlerts(ip, community, version)
            ' The alert calls run after all four colour blocks whatever their outcome, because
            ' each colour failure is caught inside its own block.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, model, _deviceName, _deviceSerial, totalCount)

            '** Write Data
            Try

                ' The write order and the error handling here match ReportSuppliesBasic, including
                ' the log block without the IP.
                WriteXMLData(ip, community, version, groupCode, sourceCode, model, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, groupCode, sourceCode, model, emptyText, description, status, decodedValue1, decodedValue2, ip, extraInfo, reportOption1, reportOption2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler matches the SnmpException handler in ReportSuppliesBasic, including the
            ' IP line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


    '**************************************************************************************************************************************************
    '* Name                 : ReportSuppliesFull
    '**************************************************************************************************************************************************
    Private Sub ReportSuppliesFull(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal extended As Boolean)

        ' This variant hands fourteen supply records to RecordDeviceDetail instead of building
        ' them inline. An SnmpException is only traced through _logger and is never added to
        ' _errorLog. Each TraceLog call marks a phase and passes the same resource that becomes
        ' sourceCode as its first argument.
        Try

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379739))

            '** Initializations
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' DeviceHomolog is set before the buffers are cleared and before any query, so it
            ' holds its new value even if the first query fails.
            _reportLines.Clear()
            _detailLines.Clear()

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379712))

            '** Definitions
            Dim model As String
            ' groupCode uses the same resource as in the other two routines, and sourceCode uses
            ' the resource that also serves as the TraceLog category.
            Dim groupCode As String = ResourceStrings.GetString(82433345)
            Dim sourceCode As String = ResourceStrings.GetString(82430558)
            ' model is queried first, so an SnmpException here stops the method before any other
            ' device read.
            model = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))

            Dim totalCount As Integer
            Dim count2 As Integer

            Dim readingKey As String
            Dim timestamp As String
            Dim status As String

            ' extraInfo comes from a different identifier than in the other two routines, while
            ' description and the two decoded values use the same identifiers.
            Dim extraInfo As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim description As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim decodedValue1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim emptyText As String = String.Empty

            ' timestamp and readingKey are formatted only after model, extraInfo, description and
            ' the two decoded values have been queried, so they reflect the time after those reads
            ' rather than the start of the method.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readingKey = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These are the same report options as in ReportSuppliesBasic.
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            Dim reportOption2 As String = ResourceStrings.GetString(82437233)

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379703))

            ' Six counters are read. totalCount and count1 use the four-colour identifiers, count2
            ' is the first term of that routine's combinedCount, and count4 uses the identifier
            ' ReportSuppliesBasic reads as count1.
            totalCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            Dim count1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345173))
            count2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82342247))
            Dim count3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345134))
            Dim count4 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82345044))
            Dim count5 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82341894))

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379679))

            status = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            Select Case status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Six report lines follow in counter order, each with the common prefix. count2
            ' carries the label that ReportSuppliesFourColor gives to combinedCount.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & count1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & count2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & count3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & count4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & count5)

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379655))

            '------------------------------ Get Information
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, sourceCode, groupCode, _deviceSerial, model)
            ' RecordDeviceDetail is called for fourteen supplies in a fixed order: cyan toner just
            ' above, then magenta, yellow and black toner, waste toner, four drums, four
            ' developers and the fuser. For the toners, the first and third identifiers are the
            ' ones ReportSuppliesFourColor reads as description and level. Every call gets the
            ' same readingKey, totalCount, count2, sourceCode, groupCode, serial and model. None
            ' of these calls has its own Try here.
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, sourceCode, groupCode, _deviceSerial, model)
            ' Waste toner is typed Waste_Toner with Color_Na because it is not tied to one colour.
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sourceCode, groupCode, _deviceSerial, model)
            ' The drum records start here, one per colour, all typed Drum_Photoconductor.
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Black, sourceCode, groupCode, _deviceSerial, model)
            ' The developer records follow, one per colour, in the same cyan, magenta, yellow,
            ' black order.
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Cyan, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Magenta, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Yellow, sourceCode, groupCode, _deviceSerial, model)
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Black, sourceCode, groupCode, _deviceSerial, model)
            ' The fuser is the last record and, like waste toner, uses Color_Na.
            RecordDeviceDetail(ip, community, version, readingKey, totalCount, count2, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, sourceCode, groupCode, _deviceSerial, model)

            '** Get Device Alerts
            Alertas = GetDeviceAlerts(ip, community, version)
            ' The alert calls come after all fourteen records and use the totalCount read above.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, model, _deviceName, _deviceSerial, totalCount)

            '** Write Data
            WriteXMLData(ip, community, version, groupCode, sourceCode, model, timestamp)
            ' Unlike the other routines, the writes have no Try of their own, so only an
            ' SnmpException from them is caught, and it is only traced. SaveInventoryReport
            ' receives String.Empty for status, and commas in both decoded values and in extraInfo
            ' become '#', e.g. "A,B" becomes "A#B".
            SaveInventoryReport(_deviceName, _deviceSerial, timestamp, groupCode, sourceCode, model, emptyText, description, String.Empty, decodedValue1.Replace(","c, "#"c), decodedValue2.Replace(","c, "#"c), ip, extraInfo.Replace(","c, "#"c), reportOption1, reportOption2)

        Catch ex As SnmpSharpNet.SnmpException

            '** Log
            _logger.TraceLog(ResourceStrings.GetString(82430558), ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub

End Class
