' Polls a printer over SNMP in three variants (status, supplies and counters). Each variant sends
' one GET with a fixed list of OIDs, reads the reply by position into a firmware string, a level
' and tray sums or counters, and rebuilds the shared _reportLines list. It then passes the results
' to QueryPrinterCountersWithFallback, WriteXMLData and SaveInventoryReport, and finally refreshes
' the Alertas and Eventos fields. The three methods share _reportLines, _errorLog, _deviceName,
' _deviceSerial and _deviceEvents. An SnmpException is logged to _errorLog and followed by
' GravaLogError rather than rethrown, while other exceptions outside the inner XML/inventory block
' reach the caller.
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Globals
Imports SnmpSharpNet
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports TorneRo.Resources.Library.MyXMLReader


Partial Public Class GetData


    ''' <summary>
    ''' Sends a seven-OID GET, adds three report lines (level, first tray sum, second tray sum),
    ''' then runs the counter fallback, XML/inventory writes and alert refresh, in that order.
    ''' </summary>
    Private Sub PollPrinterStatus(ByVal host As String, ByVal community As String, ByVal version As String)
        Try

            Dim reply As Object
            Dim senderPdu As Pdu
            Dim _firmwareRevision As String
            Dim Data As String
            Dim _classCode As String
            Dim BinLevel As Int32
            Dim versiontemp As String
            Dim int_bandeja2 As Int32
            Dim xmlOid As String


            ' The community string becomes the agent's credential. The same parameters object
            ' carries the SNMP version chosen below.
            Dim _privacyPassword As OctetString = New OctetString(community)
            Dim param As AgentParameters = New AgentParameters(_privacyPassword)

            Dim printermodel As String = ResourceStrings.GetString(82443000)
            Dim printerserial As String = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, so every report line, the XML data and the inventory
            ' record of this poll share one value. Error log entries take a fresh Date.Now
            ' instead.
            Data = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is class state, so clearing it first keeps lines from an earlier poll
            ' out of this one.
            _reportLines.Clear()

            ' Upper-casing and trimming makes the version match below insensitive to case and
            ' surrounding spaces.
            versiontemp = version.ToUpper().Trim()

            Select Case versiontemp
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    reply = New SnmpV1Packet
                    Exit Select
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    reply = New SnmpV2Packet
                    Exit Select
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    reply = New SnmpV3Packet
                    Exit Select
                ' An unmatched version leaves param.Version at whatever AgentParameters sets by
                ' default, and the request still goes out.
                Case Else
            End Select

            Dim address As IpAddress = New IpAddress(host)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry. With these settings an
            ' unreachable host surfaces as an SnmpException, which the outer Catch handles.
            Dim sgTarget As UdpTarget = New UdpTarget(address, 161, 2000, 1)
            senderPdu = New Pdu(PduType.Get)
            senderPdu.VbList.Add(ResourceStrings.GetString(82386066))
            senderPdu.VbList.Add(ResourceStrings.GetString(82387172))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390956))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390916))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390876))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390836))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390796))
            ' Finally closes the UDP target whether Request returns or throws, so the socket is
            ' released before any exception reaches the outer Catch.
            Try
                reply = sgTarget.Request(senderPdu, param)
            Finally
                sgTarget.Close()
            End Try

            _classCode = ResourceStrings.GetString(82387143)
            ' Reply variables come back in request order, so index 1 is the second OID added
            ' above, index 2 the third, and so on.
            _firmwareRevision = reply.Pdu.VbList(1).Value.ToString()
            ' CType on the value text throws InvalidCastException if the agent returns a
            ' non-numeric value. That exception is not an SnmpException and leaves this method
            ' uncaught.
            BinLevel = CType(reply.Pdu.VbList(2).Value.ToString(), Int32)
            ' Each tray figure is the sum of two returned values. For example, 120 at index 3 and
            ' 30 at index 4 give int_bandeja1 = 150.
            Dim int_bandeja1 As Int32 = CType(reply.Pdu.VbList(3).Value.ToString(), Int32) + CType(reply.Pdu.VbList(4).Value.ToString(), Int32)
            int_bandeja2 = CType(reply.Pdu.VbList(5).Value.ToString(), Int32) + CType(reply.Pdu.VbList(6).Value.ToString(), Int32)
            xmlOid = ResourceStrings.GetString(82390056)


            ' Each line joins device name, serial, timestamp and firmware with the same separator,
            ' then a per-line resource text, then the value. For example, BinLevel 75 ends the
            ' first line.
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82436922) & BinLevel))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82443894) & int_bandeja1))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82443870) & int_bandeja2))

            ' The status variant passes BinLevel and the second tray sum as the last two
            ' arguments.
            QueryPrinterCountersWithFallback(host, community, version, _classCode, _firmwareRevision, BinLevel, int_bandeja2)


            ' A failure writing XML or recording events is logged, and the poll still goes on
            ' to refresh Alertas and Eventos. If WriteXMLData throws, SaveInventoryReport is skipped for
            ' this poll.
            Try

                WriteXMLData(host, community, version, xmlOid, _classCode, _firmwareRevision, Data)
                SaveInventoryReport(_deviceName, _deviceSerial, Data, xmlOid, _classCode, _firmwareRevision, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, printermodel, printerserial)

            Catch ex As Exception
                ' The log block is bracketed by the same marker line before and after.
                ' GravaLogError runs only once the whole block is appended.
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                GravaLogError()
            End Try

            ' These refreshes run after the inner Try, so a failed XML or inventory write does not
            ' stop them. An exception from either call is not caught here unless it is an
            ' SnmpException.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, _firmwareRevision, _deviceName, _deviceSerial, BinLevel)

        Catch ex As SnmpSharpNet.SnmpException
            ' Logs the host along with the message, so a timeout can be traced to the device that
            ' failed.
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Sends a five-OID GET, with a separate level query for one device name. It adds three report
    ''' lines with the two tray values in reverse order of reading, then follows the same fallback,
    ''' write and alert sequence as PollPrinterStatus.
    ''' </summary>
    Private Sub PollPrinterSupplies(ByVal host As String, ByVal community As String, ByVal version As String)
        Try

            Dim reply As Object
            Dim _firmwareRevision As String
            Dim senderPdu As Pdu
            Dim Data As String
            Dim BinLevel As Int32
            Dim _classCode As String
            Dim versiontemp As String
            Dim xmlOid As String


            Dim _privacyPassword As OctetString = New OctetString(community)
            Dim param As AgentParameters = New AgentParameters(_privacyPassword)

            ' The model text passed to SaveInventoryReport comes from a different resource than in
            ' the other two variants. The serial text is the same.
            Dim printermodel As String = ResourceStrings.GetString(82439336)
            Dim printerserial As String = ResourceStrings.GetString(82439333)

            Data = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            versiontemp = version.ToUpper().Trim()

            Select Case versiontemp
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    reply = New SnmpV1Packet
                    Exit Select
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    reply = New SnmpV2Packet
                    Exit Select
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    reply = New SnmpV3Packet
                    Exit Select
                Case Else
            End Select

            Dim address As IpAddress = New IpAddress(host)
            ' Same target settings as the status poll: port 161, 2000 ms timeout, one retry, with
            ' the target closed in Finally.
            Dim sgTarget As UdpTarget = New UdpTarget(address, 161, 2000, 1)
            senderPdu = New Pdu(PduType.Get)
            senderPdu.VbList.Add(ResourceStrings.GetString(82386066))
            senderPdu.VbList.Add(ResourceStrings.GetString(82387172))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390956))
            ' The last two OIDs differ from the status poll. This variant reads single values
            ' rather than pairs to sum.
            senderPdu.VbList.Add(ResourceStrings.GetString(82387112))
            senderPdu.VbList.Add(ResourceStrings.GetString(82387072))
            Try
                reply = sgTarget.Request(senderPdu, param)
            Finally
                sgTarget.Close()
            End Try

            ' The class code here is a fixed resource, not a value from the reply.
            _classCode = ResourceStrings.GetString(82389679)
            _firmwareRevision = reply.Pdu.VbList(1).Value.ToString()
            BinLevel = CType(reply.Pdu.VbList(2).Value.ToString(), Int32)
            ' Unlike the status variant, each tray value is a single reply entry. Index 3 and
            ' index 4 are read as returned.
            Dim int_bandeja1 As Integer = CType(reply.Pdu.VbList(3).Value.ToString(), Int32)
            Dim int_bandeja2 As Integer = CType(reply.Pdu.VbList(4).Value.ToString(), Integer)
            xmlOid = ResourceStrings.GetString(82390056)

            ' String.Equals is an exact, case-sensitive comparison, so _deviceName must match the
            ' resource text character for character.
            Dim IsOjS1200 As Boolean = _deviceName.Equals(ResourceStrings.GetString(82387032))

            If IsOjS1200 Then
                ' For the matching device, BinLevel is replaced by a separate query. The replaced
                ' value is what the report line, the fallback call and _deviceEvents receive.
                BinLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82387018))
            End If


            ' The second line reports int_bandeja2 and the third int_bandeja1, each under its own
            ' resource label.
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82436922) & BinLevel))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82379870) & int_bandeja2))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82380239) & int_bandeja1))

            ' BinLevel is passed for both of the last two arguments in this variant.
            QueryPrinterCountersWithFallback(host, community, version, _classCode, _firmwareRevision, BinLevel, BinLevel)


            Try

                ' A throw from WriteXMLData skips SaveInventoryReport, as in the status poll, and
                ' control goes to the logging Catch.
                WriteXMLData(host, community, version, xmlOid, _classCode, _firmwareRevision, Data)
                SaveInventoryReport(_deviceName, _deviceSerial, Data, xmlOid, _classCode, _firmwareRevision, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, printermodel, printerserial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                GravaLogError()
            End Try

            ' These run after the inner Try whether or not the XML and inventory writes succeeded.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, _firmwareRevision, _deviceName, _deviceSerial, BinLevel)

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the class code from the reply and makes five further single-value queries. It reports
    ''' the level plus five counters, six lines in all, then follows the shared fallback, write and
    ''' alert sequence.
    ''' </summary>
    Private Sub PollPrinterCounters(ByVal host As String, ByVal community As String, ByVal version As String)
        Try

            Dim reply As Object
            Dim _firmwareRevision As String
            Dim Data As String
            Dim senderPdu As Pdu
            Dim _classCode As String
            Dim BinLevel As Int32
            Dim versiontemp As String
            Dim xmlOid As String


            Dim _privacyPassword As OctetString = New OctetString(community)
            Dim param As AgentParameters = New AgentParameters(_privacyPassword)

            Dim printermodel As String = ResourceStrings.GetString(82443000)
            Dim printerserial As String = ResourceStrings.GetString(82439333)

            Data = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            versiontemp = version.ToUpper().Trim()

            Select Case versiontemp
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    reply = New SnmpV1Packet
                    Exit Select
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    reply = New SnmpV2Packet
                    Exit Select
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    reply = New SnmpV3Packet
                    Exit Select
                Case Else
            End Select

            Dim address As IpAddress = New IpAddress(host)
            Dim sgTarget As UdpTarget = New UdpTarget(address, 161, 2000, 1)
            senderPdu = New Pdu(PduType.Get)
            ' The first two OIDs differ from the status poll. Entries three to seven are the same
            ' OIDs the status poll requests.
            senderPdu.VbList.Add(ResourceStrings.GetString(82386131))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390088))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390956))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390916))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390876))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390836))
            senderPdu.VbList.Add(ResourceStrings.GetString(82390796))
            Try
                reply = sgTarget.Request(senderPdu, param)
            Finally
                sgTarget.Close()
            End Try


            ' Only this variant takes the class code from the device reply (index 0) rather than
            ' from a resource.
            _classCode = reply.Pdu.VbList(0).Value.ToString()
            _firmwareRevision = reply.Pdu.VbList(1).Value.ToString()
            BinLevel = CType(reply.Pdu.VbList(2).Value.ToString(), Int32)
            Dim int_bandeja1 As Integer = CType(reply.Pdu.VbList(3).Value.ToString(), Int32) + CType(reply.Pdu.VbList(4).Value.ToString(), Int32)
            Dim int_bandeja2 As Integer = CType(reply.Pdu.VbList(5).Value.ToString(), Int32) + CType(reply.Pdu.VbList(6).Value.ToString(), Int32)
            xmlOid = ResourceStrings.GetString(82390056)
            ' Each QueryValueInt call is a separate SNMP request made after the main target has
            ' closed. Five counters mean five more round trips to the host.
            Dim counter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim counter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim counter3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim counter4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387450))
            Dim counter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387410))


            ' Six lines are built: BinLevel first, then counter1 to counter5, each with its own
            ' resource label after the firmware field.
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82436922) & BinLevel))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82387370) & counter1))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82387344) & counter2))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82387312) & counter3))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82387280) & counter4))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & _firmwareRevision & ResourceStrings.GetString(82387248) & counter5))

            ' Receives the first-tray-free arguments used by the status poll, BinLevel and the
            ' second tray sum.
            QueryPrinterCountersWithFallback(host, community, version, _classCode, _firmwareRevision, BinLevel, int_bandeja2)


            Try

                WriteXMLData(host, community, version, xmlOid, _classCode, _firmwareRevision, Data)
                SaveInventoryReport(_deviceName, _deviceSerial, Data, xmlOid, _classCode, _firmwareRevision, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, printermodel, printerserial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(host, community, version)
            ' _deviceEvents gets BinLevel straight from the main reply, since this variant does
            ' not override it.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, _firmwareRevision, _deviceName, _deviceSerial, BinLevel)

        Catch ex As SnmpSharpNet.SnmpException
            ' Same logging path as the other two variants: marker, fixed message, host, exception
            ' text, marker, then GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662)) '--Rotina de gravação de Log
            GravaLogError()
        End Try

    End Sub

End Class
