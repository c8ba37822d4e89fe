' Collects one printer's status and page counters over SNMP, turns them into delimited report
' lines and hands them to the XML writer, the inventory report and the alert and event collectors.
' Each Collect routine follows the same path. It stamps the time, clears the shared _reportLines
' list, reads the serial and counters, appends one line per value, passes counters on to
' QueryPrinterCountersWithFallback or ReadInkLevels, then calls WriteXMLData and
' SaveInventoryReport, and finally refreshes Alertas and Eventos. The routines share _deviceName,
' _deviceSerial, _reportLines, _errorLog, _logger and _deviceEvents, so they assume the device
' identity is already set before they are called. SNMP failures are caught once per routine and
' either written to _errorLog and passed to GravaLogError, or traced.
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Net
Imports TorneRo.Resources.Library.Functions
Imports TorneRo.Resources.Library.Data
Imports TorneRo.Resources.Library.Constants
Partial Public Class GetData



    ''' <summary>
    ''' Busca informaçőes através de SNMP baseado no Datasheet do fabricante.
    ''' </summary>
    ''' <param name="strIP">String - Endereço IP do Device</param>
    ''' <param name="strDevComm">String - Comunidade SNMP do Device</param>
    ''' <param name="strSNMP">String - Versão SNMP do Device</param>
    Private Sub CollectStatusRecords(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterSerial As String
        Dim strPrinterModel As String

        Dim strTonerModel As String

        Dim strCreatedAt As String
        Dim intPrinterPage As Integer

        ' Both values are fixed resource strings that are passed unchanged as the last two
        ' arguments of SaveInventoryReport. They carry nothing read from the device.
        Dim strWsParamM As String
        Dim strWsParamS As String

        ' Only SnmpSharpNet.SnmpException is caught at this level. Any other exception raised by
        ' the queries or by QueryPrinterCountersWithFallback leaves the routine and reaches the
        ' caller, while the XML and send block below has its own broader handler.
        Try

            ' The routine returns before anything is cleared or queried when the device name
            ' differs from the resource value. In that case _reportLines keeps whatever the
            ' previous run left in it, and Alertas and Eventos are not refreshed.
            If _
                _deviceName <> ResourceStrings.GetString(82388431) _
                Then Exit Sub

            strWsParamM = ResourceStrings.GetString(82443000)
            strWsParamS = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, so every report line, the XML data and the inventory
            ' record of this run carry the same instant. Error-log entries format DateTime.Now
            ' again with the same pattern at the moment they are written.
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Clearing here ensures that only the line built below is present when the counters,
            ' XML and inventory steps run.
            _reportLines.Clear()
            ' The model is a fixed resource string rather than a value read from the device, so
            ' every printer handled here reports the same model.
            strPrinterModel = ResourceStrings.GetString(82386840)

            ' The serial and page count each come from a separate SNMP query through the shared
            ' helpers, one request per value.
            strPrinterSerial = QueryValueText(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387537))
            intPrinterPage = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82388409))
            strTonerModel = ResourceStrings.GetString(82390056)

            ' Each report line is the device name, device serial, timestamp and printer serial
            ' joined by the same separator resource, followed by a label resource and the counter.
            ' With the separator written S and the label L, a page count of 1234 gives Name S
            ' DevSerial S CreatedAt S PrinterSerial L 1234.
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82436922) & intPrinterPage)

            ' The same page count is passed for both counter arguments, so both values given to
            ' the helper are identical for this device.
            QueryPrinterCountersWithFallback(strIP, strDevComm, strSNMP, strPrinterModel, strPrinterSerial, intPrinterPage, intPrinterPage)

#Region "SENDING DATA"

            ' This inner handler catches any exception from XML writing or sending, so a failed
            ' write or send is logged and alerts and events are still collected. If WriteXMLData
            ' throws, SaveInventoryReport is skipped for this run.
            Try

                WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

                ' Apart from the identity fields, only the IP and the two fixed parameter strings
                ' are filled in. The other optional inventory fields are sent as empty strings.
                SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, String.Empty,
                                String.Empty,
                                String.Empty, String.Empty, String.Empty, strIP, String.Empty, strWsParamM,
                                strWsParamS)

            Catch ex As Exception
                ' The entry is framed by the same resource line before and after it, and each
                ' inner line starts with a timestamp in the same format as strCreatedAt, so
                ' entries from different runs stay separable.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called right after the entries are added, so each failure gets
                ' its own call instead of waiting for the end of the routine.
                GravaLogError()
            End Try

#End Region

#Region "Alertas"

            ' Alerts and events are refreshed only if no SnmpException occurred earlier. Events
            ' also receive the printer serial, the device identity and the page count read above.
            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial,
                                               intPrinterPage)

#End Region

        Catch ex As SnmpSharpNet.SnmpException

            ' Unlike the inner handler, this entry also records the IP address, which helps
            ' identify the printer that failed to answer over SNMP.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


#Region "CANON WEB TEST"

    ''' <summary>
    ''' Reads the serial, a device-info value and a driver page count over SNMP, and reads a page
    ''' count through CanonWebCounter_Page from the IP alone. The web value is only traced, and the
    ''' reported counter is fixed at zero. SaveInventoryReport runs before WriteXMLData, and neither
    ''' is wrapped in an inner handler, so a non-SNMP exception from either one leaves the routine
    ''' and skips the alert refresh.
    ''' </summary>
    Private Sub CollectWebCounterSnapshot(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterModel As String
        Dim strPrinterSerial As String
        Dim strTonerModel As String
        Dim intPrinterPage As Integer
        Dim strCreatedAt As String

        Try

            ' The same fixed parameter resources as CollectStatusRecords are used, so the
            ' inventory record is tagged the same way.
            Dim strWsParamM As String = ResourceStrings.GetString(82443000)
            Dim strWsParamS As String = ResourceStrings.GetString(82439333)
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()
            ' The model is again a fixed resource string, one that differs from the one used by
            ' CollectStatusRecords.
            strPrinterModel = ResourceStrings.GetString(82386747)

            strPrinterSerial = QueryValueText(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387537))

            ' This value is never filled, so SaveInventoryReport always receives an empty string
            ' in its seventh argument from this routine.
            Dim strMpsPageCount As String = String.Empty
            Dim strDeviceInfo As String = QueryValueText(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82439233))
            Dim strPrintDriverPageCount As String = QueryValueText(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82442456))
            ' The web page count is converted to text only so it can be written to the trace log
            ' below. It never reaches the report lines or the inventory record.
            Dim strMpsPrinterPage As String = CStr(CanonWebCounter_Page(strIP))

            strTonerModel = ResourceStrings.GetString(82390056)

            _logger.TraceLog(strIP & ResourceStrings.GetString(82388376), strMpsPrinterPage)

            ' Because the page count is forced to zero, the report line, ReadInkLevels and the
            ' event collector all see 0 for this device.
            intPrinterPage = 0

            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82436922) &
                intPrinterPage)

            ' ReadInkLevels is called here instead of QueryPrinterCountersWithFallback, with the
            ' zero page count passed for both counter arguments.
            ReadInkLevels(strIP, strDevComm, strSNMP, strPrinterModel, strPrinterSerial, intPrinterPage, intPrinterPage)

            ' Unlike the other routines, this call fills the driver page count in the eighth
            ' argument and the device-info text in the thirteenth. The seventh argument stays
            ' empty.
            SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, strMpsPageCount,
                            strPrintDriverPageCount, String.Empty, String.Empty, String.Empty, strIP, strDeviceInfo,
                            strWsParamM,
                            strWsParamS)

            WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

            ' Alerts are refreshed only when both the inventory save and the XML write returned
            ' without throwing.
            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial, intPrinterPage)

        Catch ex As SnmpSharpNet.SnmpException

            ' SNMP failures here are sent only to the trace log under the IP, not to _errorLog.
            ' GravaLogError is not called, so nothing is written to the error log for this
            ' routine.
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388376), ResourceStrings.GetString(82390548))
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388376), ex.Message)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reads a serial that is filtered to allowed characters and one page counter, tracing every
    ''' intermediate value under the IP. The routine writes one or two report lines, depending on
    ''' the device name. No counter helper is called. WriteXMLData runs before SaveInventoryReport,
    ''' with no inner handler, so a write failure that is not an SnmpException skips the save and
    ''' the alert refresh.
    ''' </summary>
    Private Sub CollectFilteredStatus(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterSerial As String
        Dim strCreatedAt As String
        Dim intPrinterPage As Integer
        Dim strPrinterModel As String
        Dim strTonerModel As String

        Try

            Dim strWsParamM As String = ResourceStrings.GetString(82443000)
            ' The second parameter uses a different resource from every other routine here, so
            ' inventory records from this path are tagged differently.
            Dim strWsParamS As String = ResourceStrings.GetString(82388365)
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()
            ' The model is a fixed resource string and is traced right away, so the trace log
            ' shows which path handled the IP.
            strPrinterModel = ResourceStrings.GetString(82424678)
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388359), strPrinterModel)

            ' The serial and page count are read with different query keys from those of
            ' CollectStatusRecords.
            strPrinterSerial = QueryValueText(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82388340))
            ' Keeps only the characters accepted by IsCharInSetC. If none pass, the serial becomes
            ' an empty string and is still reported, written and sent.
            strPrinterSerial = String.Concat(strPrinterSerial.Where(AddressOf IsCharInSetC))
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388359), strPrinterSerial)

            ' Each value is traced right after it is read, so a trace that stops partway shows
            ' which query raised the exception.
            intPrinterPage = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82388296))
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388359), CStr(intPrinterPage))

            strTonerModel = ResourceStrings.GetString(82390056)
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388359), strTonerModel)

            ' The trace entry is exactly the line added to _reportLines next, so the log mirrors
            ' the report content.
            _logger.TraceLog(strIP & ResourceStrings.GetString(82388359),
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82437485) & intPrinterPage)

            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82437485) & intPrinterPage)

            ' Only the device name is upper-cased, and String.Equals compares ordinally. A match
            ' therefore needs the resource value to be upper-case already. When it matches, a
            ' second line with the same counter but another label is added, so the report holds
            ' two lines for this device.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) Then
                _reportLines.Add(
                    _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                    ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82388268) & intPrinterPage)
            End If

            WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

            SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, String.Empty,
                            String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty,
                            strWsParamM, strWsParamS)

            ' Alerts and events are built only after both writers returned, using the filtered
            ' serial and the single page count.
            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial, intPrinterPage)

        Catch ex As SnmpSharpNet.SnmpException

            ' This has the same framed entry as the outer handler of CollectStatusRecords,
            ' including the IP and the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Sends one raw SNMP Get with two bindings and reads the model from the first response item
    ''' and the serial from the second. It then reads four counters through QueryValueInt and
    ''' derives one delta. Four labeled report lines are built. The total and the delta go to
    ''' QueryPrinterCountersWithFallback, and the total alone goes to the event collector.
    ''' </summary>
    Private Sub CollectCounterDeltas(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterSerial As String
        Dim strCreatedAt As String
        Dim objResult As Object
        Dim intTotalCounter As Integer
        Dim objParam As AgentParameters
        Dim objPdu As Pdu
        Dim strPrinterModel As String
        Dim strVersion As String
        Dim intSecondCounter As Integer
        Dim intCounterDelta As Integer
        Dim strTonerModel As String

        Try

            ' The community string becomes the credential carried by every request sent with
            ' objParam.
            Dim objCommunity As New OctetString(strDevComm)
            objParam = New AgentParameters(objCommunity)

            Dim strWsParamM As String = ResourceStrings.GetString(82443000)
            Dim strWsParamS As String = ResourceStrings.GetString(82439333)
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource values. If none matches, Version keeps whatever AgentParameters set in its
            ' constructor. The packet object created in each case is replaced by the Request
            ' result further down.
            strVersion = strSNMP.ToUpper().Trim()
            Select Case strVersion
                Case ResourceStrings.GetString(82414588)
                    objParam.Version = SnmpVersion.Ver1
                    objResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    objParam.Version = SnmpVersion.Ver2
                    objResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    objParam.Version = SnmpVersion.Ver3
                    objResult = New SnmpV3Packet()
            End Select

            ' The target sends to UDP port 161 with a 2000 ms timeout and one retry, as set by the
            ' UdpTarget constructor arguments.
            Dim objAgent As New SnmpSharpNet.IpAddress(strIP)
            Dim objTarget As New UdpTarget(CType(objAgent, System.Net.IPAddress), 161, 2000, 1)

            ' The order of the two bindings matters, because the model is read from response index
            ' 0 and the serial from index 1.
            objPdu = New Pdu(PduType.Get)
            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            objPdu.VbList.Add(ResourceStrings.GetString(82387172))

            ' Finally closes the socket even when Request throws. An SnmpException then still
            ' reaches the outer handler, after the target is closed.
            Try
                objResult = objTarget.Request(objPdu, objParam)
            Finally
                objTarget.Close()
            End Try

            ' The three nested CallByName calls are late-bound property reads on the result. The
            ' middle one is an indexed read with index 0, and the final value is turned into text
            ' with ToString.
            strPrinterModel = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 0),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' This follows the same chain with index 1, so the serial comes from the second
            ' binding added to the PDU.
            strPrinterSerial = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get),
                                                     ResourceStrings.GetString(82414538), CallType.Get, 1),
                                          ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' These counters are read through separate QueryValueInt requests, each independent of
            ' the raw Get above.
            intTotalCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387072))
            intSecondCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82390916))
            ' This is plain Integer subtraction, with no check on the result. For example, a total
            ' of 15000 and a second counter of 4000 give a delta of 11000. If the second counter
            ' is larger, the delta becomes negative.
            intCounterDelta = intTotalCounter - intSecondCounter
            Dim intThirdCounter As Integer = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387870))
            Dim intLastCounter As Integer = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387648))

            strTonerModel = ResourceStrings.GetString(82390056)

            ' The four lines share the same prefix and differ only in label and value: total,
            ' second counter, delta and last counter.
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443894) & intSecondCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443870) & intCounterDelta)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82437485) & intLastCounter)

            ' QueryPrinterCountersWithFallback receives only the total and the first delta. The second
            ' and last counters appear only in the report lines.
            QueryPrinterCountersWithFallback(strIP, strDevComm, strSNMP, strPrinterModel, strPrinterSerial, intTotalCounter, intCounterDelta)

            ' As in CollectStatusRecords, an exception of any type from the XML or send step is
            ' logged here, so alerts and events are still collected afterwards.
            Try

                WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

                SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, String.Empty,
                                String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty,
                                strWsParamM, strWsParamS)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' The event collector receives the total counter, not the delta.
            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial, intTotalCounter)

        Catch ex As SnmpSharpNet.SnmpException

            ' The outer handler records the IP and the message. It also covers failures in the raw
            ' SNMP Get, such as a timeout after the single retry.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same raw Get as CollectCounterDeltas, but with a different second binding. The
    ''' model is taken from a fixed resource, and only the serial is read from the response. Five
    ''' counters are read, and two deltas are derived from them, giving seven report lines. As
    ''' before, only the total and the first delta reach QueryPrinterCountersWithFallback.
    ''' </summary>
    Private Sub CollectFullDeltas(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterSerial As String
        Dim strCreatedAt As String
        Dim intTotalCounter As Integer
        Dim objParam As AgentParameters
        Dim objResult As Object
        Dim objPdu As Pdu
        Dim strPrinterModel As String
        Dim intThirdCounter As Integer
        Dim strVersion As String
        Dim intSecondCounter As Integer
        Dim intCounterDelta As Integer
        Dim intFourthCounter As Integer
        Dim strTonerModel As String

        Try

            Dim objCommunity As New OctetString(strDevComm)
            objParam = New AgentParameters(objCommunity)

            Dim strWsParamM As String = ResourceStrings.GetString(82443000)
            Dim strWsParamS As String = ResourceStrings.GetString(82439333)
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' The version selection matches CollectCounterDeltas exactly. An unmatched version
            ' text leaves Version at its constructor value.
            strVersion = strSNMP.ToUpper().Trim()
            Select Case strVersion
                Case ResourceStrings.GetString(82414588)
                    objParam.Version = SnmpVersion.Ver1
                    objResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    objParam.Version = SnmpVersion.Ver2
                    objResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    objParam.Version = SnmpVersion.Ver3
                    objResult = New SnmpV3Packet()
            End Select

            Dim objAgent As New SnmpSharpNet.IpAddress(strIP)
            Dim objTarget As New UdpTarget(CType(objAgent, System.Net.IPAddress), 161, 2000, 1)

            objPdu = New Pdu(PduType.Get)
            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' The second binding differs from the one in the other delta routines, and its
            ' response item at index 1 becomes the serial.
            objPdu.VbList.Add(ResourceStrings.GetString(82390088))

            Try
                objResult = objTarget.Request(objPdu, objParam)
            Finally
                objTarget.Close()
            End Try

            ' The model is fixed here even though the first binding is still requested. The
            ' response item at index 0 is never read.
            strPrinterModel = ResourceStrings.GetString(82388254)
            strPrinterSerial = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get),
                                                     ResourceStrings.GetString(82414538), CallType.Get, 1),
                                          ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Apart from the last counter, the keys differ from those in CollectCounterDeltas, so
            ' this routine reads its own set of counters.
            intTotalCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387596))
            intSecondCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82388094))
            intCounterDelta = intTotalCounter - intSecondCounter
            intThirdCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82388052))
            intFourthCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387831))
            ' The second delta pairs the third and fourth counters. For example, 900 and 300 give
            ' 600. Like the first delta, it can be negative.
            Dim intThirdDelta As Integer = intThirdCounter - intFourthCounter
            Dim intLastCounter As Integer = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387648))

            strTonerModel = ResourceStrings.GetString(82390056)

            ' There are seven lines in total: total, second, first delta, third, fourth, second
            ' delta and last counter. Each label is a distinct resource.
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443894) & intSecondCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443870) & intCounterDelta)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82380239) & intThirdCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82380222) & intFourthCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82380196) & intThirdDelta)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82437485) & intLastCounter)

            ' QueryPrinterCountersWithFallback gets the total and the first delta. The third and fourth
            ' counters and their delta appear only in the report lines.
            QueryPrinterCountersWithFallback(strIP, strDevComm, strSNMP, strPrinterModel, strPrinterSerial, intTotalCounter, intCounterDelta)

            ' Failures in the XML write or the inventory save are logged here, so alert and event
            ' collection still runs.
            Try

                WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

                SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, String.Empty,
                                String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty,
                                strWsParamM, strWsParamS)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            ' Events receive the total counter. Neither delta reaches the event collector.
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial, intTotalCounter)

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Sends the same two bindings as CollectCounterDeltas, but takes the model from a fixed
    ''' resource and reads only the serial from the response. Four counters are read. The second
    ''' delta is measured from the total rather than from a fourth counter, and six report lines are
    ''' built.
    ''' </summary>
    Private Sub CollectPartialDeltas(ByVal strIP As String, ByVal strDevComm As String, ByVal strSNMP As String)

        Dim strPrinterSerial As String
        Dim strCreatedAt As String
        Dim intTotalCounter As Integer
        Dim objParam As AgentParameters
        Dim objResult As Object
        Dim objPdu As Pdu
        Dim strPrinterModel As String
        Dim strVersion As String
        Dim intSecondCounter As Integer
        Dim intCounterDelta As Integer
        Dim intThirdCounter As Integer
        Dim strTonerModel As String

        Try

            Dim objCommunity As New OctetString(strDevComm)
            objParam = New AgentParameters(objCommunity)

            Dim strWsParamM As String = ResourceStrings.GetString(82443000)
            Dim strWsParamS As String = ResourceStrings.GetString(82439333)
            strCreatedAt = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            strVersion = strSNMP.ToUpper().Trim()
            Select Case strVersion
                Case ResourceStrings.GetString(82414588)
                    objParam.Version = SnmpVersion.Ver1
                    objResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    objParam.Version = SnmpVersion.Ver2
                    objResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    objParam.Version = SnmpVersion.Ver3
                    objResult = New SnmpV3Packet()
            End Select

            Dim objAgent As New SnmpSharpNet.IpAddress(strIP)
            Dim objTarget As New UdpTarget(CType(objAgent, System.Net.IPAddress), 161, 2000, 1)

            objPdu = New Pdu(PduType.Get)
            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' The same binding as in CollectCounterDeltas is requested, and it supplies the serial
            ' at response index 1.
            objPdu.VbList.Add(ResourceStrings.GetString(82387172))

            Try
                objResult = objTarget.Request(objPdu, objParam)
            Finally
                objTarget.Close()
            End Try

            ' This fixed model differs from the ones used by the other routines, so records from
            ' this path can be told apart by model.
            strPrinterModel = ResourceStrings.GetString(82383071)
            strPrinterSerial = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get),
                                                     ResourceStrings.GetString(82414538), CallType.Get, 1),
                                          ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The total, second and last counters use the same keys as in CollectCounterDeltas, so
            ' these values match what that routine reads.
            intTotalCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387072))
            intSecondCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82390916))
            intCounterDelta = intTotalCounter - intSecondCounter
            intThirdCounter = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387870))
            ' The total is used here, not a fourth counter. For example, a total of 15000 and a
            ' third counter of 2500 give 12500. The label resource for this line differs from the
            ' one used for the second delta in CollectFullDeltas.
            Dim intThirdDelta As Integer = intTotalCounter - intThirdCounter
            Dim intLastCounter As Integer = QueryValueInt(strIP, strDevComm, strSNMP, ResourceStrings.GetString(82387648))

            strTonerModel = ResourceStrings.GetString(82390056)

            ' There are six lines in total: total, second, first delta, third, second delta and
            ' last counter.
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443894) & intSecondCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82443870) & intCounterDelta)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82380239) & intThirdCounter)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82379870) & intThirdDelta)
            _reportLines.Add(
                _deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCreatedAt &
                ResourceStrings.GetString(82438990) & strPrinterSerial & ResourceStrings.GetString(82437485) & intLastCounter)

            ' QueryPrinterCountersWithFallback gets the total and the first delta. The third counter and
            ' its delta appear only in the report lines.
            QueryPrinterCountersWithFallback(strIP, strDevComm, strSNMP, strPrinterModel, strPrinterSerial, intTotalCounter, intCounterDelta)

            ' Same pattern as the delta routines above: a failed write or save is logged, and
            ' execution continues to the alert refresh.
            Try

                WriteXMLData(strIP, strDevComm, strSNMP, strTonerModel, strPrinterModel, strPrinterSerial, strCreatedAt)

                SaveInventoryReport(_deviceName, _deviceSerial, strCreatedAt, strTonerModel, strPrinterModel, strPrinterSerial, String.Empty,
                                String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty,
                                strWsParamM, strWsParamS)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Events receive the total counter, as in the other delta routines.
            Me.Alertas = GetDeviceAlerts(strIP, strDevComm, strSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(strIP, strDevComm, strSNMP, strPrinterSerial, _deviceName, _deviceSerial, intTotalCounter)

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


End Class
