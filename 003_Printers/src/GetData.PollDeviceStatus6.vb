' Polls a network printer over SNMP, adds readings scraped from the device's web pages, and writes
' the results to report lists, supply and inventory stores and alert collections shared with the
' rest of GetData. PollDeviceStatus6 reads three OIDs plus one page fetched through Web_HP, while
' PollDeviceDetails reads nine OIDs and eight Web_Request responses. Both send a single Get, map
' one varbind to a status through the same five-way lookup, then call GetDeviceAlerts,
' _deviceEvents.GetDeviceAlerts, WriteXMLData and SaveInventoryReport in that order. Both clear
' _reportLines first, so it holds only the latest poll's lines.
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDeviceStatus6(ByVal _ip As String, ByVal _community As String, ByVal _version As String, ByVal writedb As Boolean)
        ' Only SnmpException is caught at this level; an exception from the page fetch, from CInt
        ' or from an out-of-range index before the inner Try leaves the method to its caller.
        Try
            Dim _params As AgentParameters
            Dim _result As Object
            Dim octet As OctetString
            Dim _TempCurrent As Integer
            Dim _TempMaximun As Integer
            ' AgentParameters takes the community as an OctetString, and the version chosen below
            ' is set on it before the request.
            octet = New OctetString(_community)
            _params = New AgentParameters(octet)
            Dim getmode As String = ResourceStrings.GetString(82443000)
            Dim setmode As String = ResourceStrings.GetString(82437233)
            Dim _dataleitura As String
            ' Two separate DateTime.Now reads: _dataleitura stamps the report lines, XML and
            ' inventory, while _data_hora goes only to StoreTonerRatio.
            _dataleitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim _data_hora As String
            _data_hora = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Cleared on every poll, so lines from an earlier device or an earlier run never mix
            ' with this one.
            Me._reportLines.Clear()
            ' The version text is upper-cased and trimmed first, so its case and surrounding
            ' spaces do not affect the match; if nothing matches, no version is set here.
            Select Case _version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    _params.Version = SnmpVersion.Ver1
                    _result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    _params.Version = SnmpVersion.Ver2
                    _result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    _params.Version = SnmpVersion.Ver3
                    _result = New SnmpV3Packet
            End Select
            Dim _ipAddress As New IpAddress(_ip)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim _target As New UdpTarget(_ipAddress, 161, 2000, 1)
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            ' The order of these Add calls fixes the VbList indexes read below: the first OID is
            ' index 0 and the third, the status OID, is index 2.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            Try
                ' _result is declared As Object, so the packet returned here replaces the one made
                ' in the Select, and each later _result.Pdu access is resolved at run time.
                _result = _target.Request(requestPdu, _params)
            Finally
                ' Finally closes the socket even when Request throws, before the exception reaches
                ' the outer catch.
                _target.Close()
            End Try
            ' Stays empty when the status value matches none of the five cases, and is passed on
            ' empty.
            Dim xstatus As String = String.Empty
            Dim xsn As String = _result.Pdu.VbList(2).Value.ToString
            Select Case xsn
                Case ResourceStrings.GetString(82437027)
                    xstatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xstatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xstatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xstatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xstatus = ResourceStrings.GetString(82436943)
            End Select
            ' Split always returns at least one element, so index 0 exists even without a space;
            ' for a value "A B C", arrTmData(0) is "A".
            Dim arrTmData() As String = _result.Pdu.VbList(0).Value.ToString.Split(New Char() {" "c})
            ' Splitting on carriage return alone can leave a line feed at the start of each line,
            ' which is why the fields used below are trimmed.
            Dim _html As String() = Web_HP(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82372013)).Split(New Char() {ControlChars.Cr})
            _TempCurrent = CInt(_html(17).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            _TempMaximun = CInt(_html(19).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Dim _name As String = _html(3).Trim
            ' The full text of the first varbind, whereas arrTmData(0) keeps only its first token;
            ' StoreTonerRatio receives both.
            Dim serial_number As String = _result.Pdu.VbList(0).Value.ToString
            ' Fields are joined with the same resource string that is stripped from the value, so
            ' a value cannot add an extra field to the line.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _html(3).Trim & ResourceStrings.GetString(82436922) & _html(17).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _html(3).Trim & ResourceStrings.GetString(82443894) & _html(18).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _html(3).Trim & ResourceStrings.GetString(82443870) & _html(19).Trim.Replace(ResourceStrings.GetString(82402764), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty))
            ' Four calls with identical readings, one per toner colour; they differ only in the
            ' four resource strings and the _dh colour constant.
            StoreTonerRatio(_ip, _community, _version, _data_hora, _TempCurrent, _TempMaximun, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, serial_number, arrTmData(0), Me._deviceSerial, _name)
            StoreTonerRatio(_ip, _community, _version, _data_hora, _TempCurrent, _TempMaximun, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, serial_number, arrTmData(0), Me._deviceSerial, _name)
            StoreTonerRatio(_ip, _community, _version, _data_hora, _TempCurrent, _TempMaximun, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, serial_number, arrTmData(0), Me._deviceSerial, _name)
            StoreTonerRatio(_ip, _community, _version, _data_hora, _TempCurrent, _TempMaximun, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, serial_number, arrTmData(0), Me._deviceSerial, _name)
            ' Both collections are replaced rather than appended to; the event call gets
            ' _TempCurrent as its last argument, where PollDeviceDetails passes the page count.
            Me.Alertas = GetDeviceAlerts(_ip, _community, _version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(_ip, _community, _version, _name, Me._deviceName, Me._deviceSerial, _TempCurrent)
            ' A failure in WriteXMLData skips SaveInventoryReport but still logs the error and keeps the
            ' earlier toner rows.
            Try
                WriteXMLData(_ip,
                             _community,
                             _version,
                             arrTmData(0),
                             _result.Pdu.VbList(0).Value.ToString,
                             _html(3).Trim,
                             _dataleitura)
                ' Receives _html(3), _html(5) and _html(12) untrimmed, and two empty strings where
                ' PollDeviceDetails passes xcode and xmessage.
                SaveInventoryReport(Me._deviceName,
                              Me._deviceSerial,
                              _dataleitura,
                              arrTmData(0),
                              _result.Pdu.VbList(0).Value.ToString,
                              _html(3),
                              _html(5),
                              _result.Pdu.VbList(1).Value.ToString,
                              xstatus,
                              String.Empty,
                              String.Empty,
                              _ip,
                              _html(12),
                              getmode,
                              setmode)
            Catch err As Exception
                ' The same entry opens and closes each error block in _errorLog, then
                ' GravaLogError is called.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & err.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' SNMP failures log the device IP as well as the message, so the failing printer can
            ' be identified.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82371983))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Gets every value from nine OIDs, then enriches it with eight web requests; a failure in that
    ''' web block is logged without stopping the alert, XML and inventory steps.
    ''' </summary>
    Private Sub PollDeviceDetails(ByVal _ip As String, ByVal _community As String, ByVal _version As String, ByVal writedb As Boolean)
        Try
            Dim _params As AgentParameters
            Dim _result As Object
            Dim octet As OctetString
            Dim xpage As Integer
            Dim xcode As String
            Dim xmessage As String
            Dim webData1() As String
            Dim webData2() As String
            Dim webData5() As String
            Dim webData8() As String
            octet = New OctetString(_community)
            _params = New AgentParameters(octet)
            Dim getmode As String = ResourceStrings.GetString(82439336)
            Dim setmode As String = ResourceStrings.GetString(82437233)
            Dim _dataleitura As String
            _dataleitura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim _data_hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Me._reportLines.Clear()
            ' _detailLines is cleared too, because this method adds one detail line per poll.
            Me._detailLines.Clear()
            Select Case _version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    _params.Version = SnmpVersion.Ver1
                    _result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    _params.Version = SnmpVersion.Ver2
                    _result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    _params.Version = SnmpVersion.Ver3
                    _result = New SnmpV3Packet
            End Select
            Dim _ipAddress As New IpAddress(_ip)
            Dim _target As New UdpTarget(_ipAddress, 161, 2000, 1)
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            ' The extra OID at index 1 moves the status OID to index 3 here, compared with index 2
            ' in PollDeviceStatus6; reordering these Adds shifts every VbList index below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371448))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372749))
            Try
                _result = _target.Request(requestPdu, _params)
            Finally
                _target.Close()
            End Try
            Dim scode As String = _result.Pdu.VbList(0).Value.ToString
            ' xstatus_arr(0), the first space-separated token of scode, plays the role
            ' arrTmData(0) plays in PollDeviceStatus6.
            Dim xstatus_arr() As String = scode.Split(New Char() {" "c})
            Dim xcurrent As String = _result.Pdu.VbList(1).Value.ToString
            Dim scurrent As String = _result.Pdu.VbList(2).Value.ToString
            Dim xstatus As String = String.Empty
            Dim xsn As String = _result.Pdu.VbList(3).Value.ToString
            Select Case xsn
                Case ResourceStrings.GetString(82437027)
                    xstatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xstatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xstatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xstatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xstatus = ResourceStrings.GetString(82436943)
            End Select
            Dim _name As String = _result.Pdu.VbList(4).Value.ToString
            ' Five resource strings are removed from the raw value before HexToString turns what
            ' remains into the serial text.
            Dim xserial As String = HexToString(_result.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Indexes 6 to 8 go through CInt; a non-numeric value throws InvalidCastException,
            ' which the SnmpException catch does not handle.
            xpage = CInt(_result.Pdu.VbList(6).Value.ToString)
            Dim xhits As Integer = CInt(_result.Pdu.VbList(7).Value.ToString)
            Dim xerror As Integer = CInt(_result.Pdu.VbList(8).Value.ToString)
            ' Both start empty and keep that value unless the whole web block below succeeds.
            xcode = String.Empty
            xmessage = String.Empty
            ' Three report lines for the page, hit and error counts, built with the same field
            ' layout as in PollDeviceStatus6.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _name & ResourceStrings.GetString(82436922) & CStr(xpage))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _name & ResourceStrings.GetString(82437526) & CStr(xhits))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _name & ResourceStrings.GetString(82390642) & CStr(xerror))
            Try
                ' Six requests share one path with different second arguments, and two share
                ' another; element 1 is read from the first six, so each response needs at least
                ' two lines.
                webData1 = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)).Split(ControlChars.Cr)
                webData2 = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)).Split(ControlChars.Cr)
                Dim webData3() As String = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)).Split(ControlChars.Cr)
                Dim webData4() As String = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)).Split(ControlChars.Cr)
                webData5 = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)).Split(ControlChars.Cr)
                Dim webData6() As String = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)).Split(ControlChars.Cr)
                Dim webData7() As String = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)).Split(ControlChars.Cr)
                webData8 = Web_Request(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)).Split(ControlChars.Cr)
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & _dataleitura & ResourceStrings.GetString(82438990) & _name & ResourceStrings.GetString(82438990) & CStr(xpage) & ResourceStrings.GetString(82438990) & webData1(1) & ResourceStrings.GetString(82438990) & webData2(1) & ResourceStrings.GetString(82438990) & webData3(1) & ResourceStrings.GetString(82438990) & webData4(1) & ResourceStrings.GetString(82438990) & webData5(1) & ResourceStrings.GetString(82438990) & webData6(1))
                ' webData5(1) goes through CInt; if it throws, SaveSupplyLevel is skipped and
                ' xcode and xmessage stay empty.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, _data_hora, scode, ResourceStrings.GetString(82433432), _name, _dh.Toner, _dh.Color_Black, webData1(1), xpage, webData2(1), CInt(webData5(1)))
                ' The code is the last line of webData8, and the message the last line of webData7.
                xcode = webData8(webData8.Count - 1)
                ' Count - 1 is never negative because Split returns at least one element; a
                ' response with no carriage return yields its whole text.
                xmessage = webData7(webData7.Count - 1)
            Catch ex As Exception
                ' The failure is logged and execution carries on, so alerts and inventory are
                ' still written, with empty code and message.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82372102))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Runs whether or not the web block succeeded, since both calls use only SNMP values
            ' and parameters.
            Me.Alertas = GetDeviceAlerts(_ip, _community, _version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(_ip,
                                                       _community,
                                                       _version,
                                                       _name,
                                                       Me._deviceName,
                                                       Me._deviceSerial,
                                                       xpage)
            ' As in PollDeviceStatus6, the XML is written first, and an exception from it prevents
            ' SaveInventoryReport from running.
            Try
                WriteXMLData(_ip,
                             _community,
                             _version,
                             xstatus_arr(0),
                             scode,
                             _name,
                             _dataleitura)
                SaveInventoryReport(Me._deviceName,
                              Me._deviceSerial,
                              _dataleitura,
                              xstatus_arr(0),
                              scode,
                              _name,
                              xserial,
                              scurrent,
                              xstatus,
                              xcode,
                              xmessage,
                              _ip,
                              xcurrent,
                              getmode,
                              setmode)
            Catch err As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & err.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            ' Logs a label specific to this method, followed by the IP and the exception message,
            ' inside the usual separator entries.
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82372542))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
