' Polls one printer over SNMP with a single Get request of twenty entries, then turns the
' positional answers into report lines, per-supply detail lines and saved records. PollPrinter29
' empties the shared _reportLines and _detailLines lists, builds agent parameters from the
' community and version text, sends the request over UDP, and reads each answer back by its
' position in the response. Four counters become report lines, four supply blocks feed
' _detailLines and SaveSupplyLevel, and the inventory values go to WriteXMLData and
' SaveInventoryReport. Failures are added to _errorLog and followed by a call to GravaLogError, in
' separate Try blocks so a later stage can fail without undoing work already done.
Option Strict Off
Option Explicit On
Imports TorneRo.Resources.Library
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' versionText is upper-cased and trimmed before it is matched against three resource strings,
    ''' and deviceAddress is handed to SnmpSharpNet.IpAddress. Alertas, Eventos, _reportLines,
    ''' _detailLines and _errorLog are class state that this method overwrites or appends to.
    ''' </summary>
    Private Sub PollPrinter29(ByVal deviceAddress As String, ByVal communityName As String, ByVal versionText As String, ByVal flag As Boolean)
        ' The outer handler catches only SnmpSharpNet.SnmpException. Any other exception type
        ' raised outside the two inner Try blocks, such as a failed CInt conversion, propagates to
        ' the caller.
        Try
            Dim result As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim systemName As String
            Dim level As Integer
            Dim supplyValue As String
            Dim supplyOldValue As String
            Dim supplyType As String
            Dim supplyColor As String
            Dim timeStamp As String
            Dim counterValue As Integer
            Dim supplyNewValue As String
            Dim firstValue As String
            Dim categoryText As String
            Dim statusText As String
            Dim statusCode As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim dateStamp As String
            Dim startupCount As Integer

            Dim comm As SnmpSharpNet.OctetString
            ' AgentParameters takes the community as an OctetString rather than a plain String.
            comm = New SnmpSharpNet.OctetString(communityName)

            'Define agent parameters class
            param = New SnmpSharpNet.AgentParameters(comm)

            ' Both report fields are looked up here but are only passed through to
            ' SaveInventoryReport at the end.
            Dim reportField1 As String
            reportField1 = ResourceStrings.GetString(82443000)

            Dim reportField2 As String
            reportField2 = ResourceStrings.GetString(82437233)

            ' Both stamps are taken once, before the request. Every report line, detail line and
            ' saved record from this poll therefore carries the same time, even when the request
            ' waits through its timeout.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The lists are emptied before any network call. If the poll fails early, they are
            ' left empty rather than still holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            'Define Snmp parameters

            Select Case versionText.ToUpper.Trim
                ' If versionText matches none of the three cases, param keeps the version that the
                ' AgentParameters constructor set.
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Construct target
            Dim ipadd As SnmpSharpNet.IpAddress
            ipadd = New SnmpSharpNet.IpAddress(deviceAddress)

            Dim target As SnmpSharpNet.UdpTarget
            ' The target uses port 161, a 2000 ms timeout and 1 retry. A device that never answers
            ' costs about two attempts of 2000 ms, roughly 4 s, before the request fails.
            target = New SnmpSharpNet.UdpTarget(ipadd, 161, 2000, 1)

            'Pdu class used for all requests
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The reads below fetch values by their position in the response, so the order of
            ' these Adds is the mapping. Index 0 is firstValue, 1 secondValue, 2 thirdValue, 3
            ' statusCode, 4 systemName, 6 and 7 the hex values, 8 to 11 the counters, and 12 to 19
            ' four value/level pairs. Inserting or removing an Add shifts every later index.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345200))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345083))
            requestPdu.VbList.Add(ResourceStrings.GetString(82342282))
            requestPdu.VbList.Add(ResourceStrings.GetString(82342111))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally closes the target whether Request returns or throws. A thrown
                ' exception then goes on to the outer handler.
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            ' Each read makes three late-bound property Gets through CallByName. The first reads a
            ' property of the response, the second reads an indexed property at the given
            ' position, and the third reads a property of that item, which is then turned into
            ' text with ToString. Only the index changes from one read to the next.
            firstValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' categoryText is a fixed resource string and does not come from the device.
            categoryText = ResourceStrings.GetString(82433345)

            Dim secondValue As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim thirdValue As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty
            ' The status is read as text at index 3 and compared as a string, not as a number.
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' If none of the five resource values matches, statusText stays String.Empty and is
            ' passed on to SaveInventoryReport empty.
            Select Case statusCode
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

            systemName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim emptyValue As String = String.Empty

            ' Every occurrence of a resource substring is removed from the value's text before
            ' HexToString receives it.
            Dim hexValue1 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue2 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt works on the text of each value. Non-numeric text throws InvalidCastException
            ' here, outside the inner Try blocks and not an SnmpException, so the method exits
            ' before any report line is added.
            counterValue = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim secondCounter As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            startupCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim outputCounter As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The four report lines share one prefix: name, serial, timeStamp and systemName,
            ' joined by the same separator resource. They differ only in a suffix resource and the
            ' counter. With counterValue 1500, for example, the first line ends with its suffix
            ' followed by "1500".
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82436922) + CStr(counterValue))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82443894) + CStr(secondCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82443870) + CStr(startupCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82390642) + CStr(outputCounter))

            ' This Try covers the four supply blocks. If one block fails, the remaining blocks are
            ' skipped, but the detail lines and saves already made stay in place, and the alert
            ' and inventory steps below still run.
            Try

                '#############################################################################################################

                supplyValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' This block reads the value at index 12 and the level at index 13. The next
                ' blocks use 14/15, 16/17 and 18/19. The old and new values are reset to
                ' String.Empty in each block, so nothing carries over from the previous supply.
                supplyOldValue = String.Empty
                supplyNewValue = String.Empty
                supplyType = _dh.Toner
                level = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                ' A level of -3 is replaced with 1 before it reaches both the detail line and
                ' SaveSupplyLevel. For example, -3 becomes "1", while 0 or 57 pass through
                ' unchanged.
                If level.Equals(-3) Then level = 1
                ' Detail fields are name, serial, timeStamp, systemName, counterValue, supply
                ' value, old value, new value, type, level and color, all joined by the same
                ' separator resource. The old and new fields are always empty in this method.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82438990) + CStr(counterValue) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + supplyOldValue + ResourceStrings.GetString(82438990) + supplyNewValue + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + supplyColor)
                ' SaveSupplyLevel receives dateStamp rather than timeStamp, together with the
                ' converted level.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, categoryText, systemName, supplyType, supplyColor, supplyValue, startupCount, supplyOldValue, level)

                '#############################################################################################################

                supplyValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyOldValue = String.Empty
                supplyNewValue = String.Empty
                supplyType = _dh.Toner
                level = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                If level.Equals(-3) Then level = 1
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82438990) + CStr(counterValue) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + supplyOldValue + ResourceStrings.GetString(82438990) + supplyNewValue + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, categoryText, systemName, supplyType, supplyColor, supplyValue, startupCount, supplyOldValue, level)

                '#############################################################################################################

                supplyValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyOldValue = String.Empty
                supplyNewValue = String.Empty
                supplyType = _dh.Toner
                level = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                If level.Equals(-3) Then level = 1
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82438990) + CStr(counterValue) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + supplyOldValue + ResourceStrings.GetString(82438990) + supplyNewValue + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, categoryText, systemName, supplyType, supplyColor, supplyValue, startupCount, supplyOldValue, level)

                '#############################################################################################################

                supplyValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplyOldValue = String.Empty
                supplyNewValue = String.Empty
                supplyType = _dh.Toner
                level = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                If level.Equals(-3) Then level = 1
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + systemName + ResourceStrings.GetString(82438990) + CStr(counterValue) + ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + supplyOldValue + ResourceStrings.GetString(82438990) + supplyNewValue + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, firstValue, categoryText, systemName, supplyType, supplyColor, supplyValue, counterValue, supplyOldValue, level)

                '#############################################################################################################

            Catch ex As Exception

                ' Each error entry is framed by the same separator resource line at the top and
                ' bottom. Every line in between starts with the current time in the timeStamp
                ' format, and the entry records the device address and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82345235))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called right after the entry is complete, as it is in each of
                ' the three handlers.
                GravaLogError()
            End Try

            ' Both calls run even if a supply block failed. Eventos also receives the systemName,
            ' device name, serial and counterValue read in this poll.
            Alertas = GetDeviceAlerts(deviceAddress, communityName, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, communityName, versionText, systemName, _deviceName, _deviceSerial, counterValue)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll and only the
                ' message is logged.
                WriteXMLData(deviceAddress, communityName, versionText, categoryText, firstValue, systemName, timeStamp)
                ' emptyValue is always String.Empty at this point. statusText, the hex values and
                ' the three leading values all come from the positional reads above.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, categoryText, firstValue, systemName, emptyValue, thirdValue, statusText, hexValue1, hexValue2, deviceAddress, secondValue, reportField1, reportField2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other two handlers, this entry logs the message but not the device
                ' address.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when an SnmpException escapes the body, such as one raised by the request.
            ' At that point _reportLines and _detailLines may be empty or only partly filled.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub

End Class
