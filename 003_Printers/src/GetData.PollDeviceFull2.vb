' Polls a network device over SNMP at one of two depths and turns the replies into report lines,
' detail lines, alerts, events and saved output. Both routines follow the same flow. Each clears
' the class-level _reportLines and _detailLines, sends one SNMP GET for a fixed set of OIDs read
' from ResourceStrings, and reads the reply by position. It then adds lines to the lists, fetches
' alerts and events, and calls WriteXMLData and SaveInventoryReport. PollDeviceFull2 also reads
' two pages from the device through Web_Request to build detail lines and to take the last history
' entry. Failures are appended to _errorLog as framed blocks and handed to GravaLogError.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports System.Net.Mail
Imports System.Data.Common
Imports System.IO.Compression
Imports System.IO.Packaging
Imports System.Net
Imports System.Text
Imports System.Management
Imports System.Security
Imports SnmpSharpNet

Partial Public Class GetData

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''' DELCARAÇÕES PARA O NOVO SISTEMA DE COLETA DE DADOS VIA SNMP ''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    ''' <summary>
    ''' Polls one device at address with community and SNMP version. It builds five
    ''' report lines and four detail lines, then gathers alerts and events, and writes the
    ''' reading.
    ''' </summary>
    Private Sub PollDeviceFull2(ByVal address As String, ByVal community As String, ByVal version As String, ByVal tempo As Boolean)


        ' Only SnmpSharpNet.SnmpException is caught at this level. A conversion or index error in
        ' the parsing below is not caught here and leaves the method to the caller.
        Try

            ' Declared As Object so the packet type chosen by version can differ;
            ' packet.Pdu.VbList below is then resolved by late binding at run time.
            Dim packet As Object
            Dim pdu As Pdu
            Dim communityString As New OctetString(community) 'Community

            Dim agentparam As New AgentParameters(communityString)

            ' Both fields are read once here and passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)
            ' One timestamp is taken before the request and reused in every report and detail line
            ' and in both save calls, so all rows of one poll carry the same time; the error
            ' entries format a fresh DateTime.Now instead.
            Dim SnmpTimeString As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Both lists are class-level and shared with PollDeviceBasic2, so clearing them first
            ' means they hold only this poll's lines afterwards.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so input that differs
            ' only in case or surrounding spaces still matches; the chosen case sets
            ' agentparam.Version, which decides the SNMP version of the request.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry; when no
            ' reply comes back, SnmpSharpNet raises an SnmpException, which the outer Catch logs.
            Dim Target As New UdpTarget(agentAddress, 161, 2000, 1)

            pdu = New Pdu(PduType.[Get])

            ' Eleven OIDs go out in one GET. An SNMP response keeps the request's variable-binding
            ' order, so VbList indexes 0 to 10 below map to these lines in sequence, and inserting
            ' or removing an entry shifts every index after it.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82370678))
            pdu.VbList.Add(ResourceStrings.GetString(82372839))
            pdu.VbList.Add(ResourceStrings.GetString(82372784))
            pdu.VbList.Add(ResourceStrings.GetString(82371448))
            pdu.VbList.Add(ResourceStrings.GetString(82371410))

            Try
                ' Finally closes the target whether Request returns or throws; a thrown exception
                ' still propagates to the outer Catch.
                packet = Target.Request(pdu, agentparam)
            Finally
                Target.Close()
            End Try

            Dim resultadosds As String = packet.Pdu.VbList(0).Value.ToString()
            ' Splitting on single spaces makes DeviceString(0) the text before the first space, or
            ' the whole value when there is none; an empty value still yields one empty element,
            ' so index 0 always exists.
            Dim DeviceString() As String = resultadosds.Split(New [Char]() {" "c})
            Dim model As String = packet.Pdu.VbList(1).Value.ToString()
            Dim deviceID As String = packet.Pdu.VbList(2).Value.ToString()
            Dim statusImpressoraText As String = String.Empty
            Dim statusImpressora As String = packet.Pdu.VbList(3).Value.ToString()
            ' Maps the raw status value to a display text. A value that matches none of the five
            ' cases leaves statusImpressoraText empty, and SaveInventoryReport receives that empty
            ' text.
            Select Case statusImpressora
                Case ResourceStrings.GetString(82437027)
                    statusImpressoraText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressoraText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressoraText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressoraText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressoraText = ResourceStrings.GetString(82436943)
            End Select

            ' Five resource-defined substrings are stripped from the value's text before
            ' HexToString decodes what remains; the next line applies the same chain to index 5.
            Dim Jam_Tray1 As String = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Jam_Tray2 As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt converts the text of indexes 6 to 10; a non-numeric value raises
            ' InvalidCastException, which the SnmpException handler does not catch.
            Dim cor1 As Integer = CInt(packet.Pdu.VbList(6).Value.ToString())
            Dim cor2 As Integer = CInt(packet.Pdu.VbList(7).Value.ToString())
            Dim cor3 As Integer = CInt(packet.Pdu.VbList(8).Value.ToString())
            Dim cor4 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString())
            Dim cor5 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString())

            Dim lastCounterValue As String = String.Empty
            Dim lastCounterLabel As String = String.Empty

            ' One line per counter, cor1 to cor5, in order. Each line joins name, serial,
            ' timestamp and Jam_Tray1 with the shared separator resource, then adds a
            ' counter-specific label resource before the value, so five counters give exactly five
            ' lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82436922) + CStr(cor1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82443894) + CStr(cor2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82443870) + CStr(cor3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82407848) + CStr(cor4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82407824) + CStr(cor5))

            ' The web reads have their own Try, so a failed fetch or a short response logs an
            ' error but alerts, events and saving still run.
            Try
                ' Each call builds a URL from a prefix resource, the device address and a page
                ' suffix, plus a second resource argument. The six column calls share one page and
                ' the two history calls another. Responses are split on carriage return only, so
                ' with CR LF endings every element after the first starts with the line feed.
                Dim column1 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)).Split(ControlChars.Cr), String())
                Dim column2 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)).Split(ControlChars.Cr), String())
                Dim column3 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)).Split(ControlChars.Cr), String())
                Dim column4 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)).Split(ControlChars.Cr), String())
                Dim column5 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)).Split(ControlChars.Cr), String())
                Dim column6 As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)).Split(ControlChars.Cr), String())
                Dim historyLabels As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)).Split(ControlChars.Cr), String())
                Dim historyValues As String() = CType(Web_Request(ResourceStrings.GetString(82381403) + address + ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)).Split(ControlChars.Cr), String())

                ' Elements 1 to 4 of each column become four detail lines; element 0, the text
                ' before the first CR, is not used. Each column needs at least five elements, e.g.
                ' h CR a CR b CR c CR d gives rows a to d. With fewer, the index error jumps to
                ' the Catch, and lines already added stay in _detailLines.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82438990) + CStr(cor1) + ResourceStrings.GetString(82438990) + column1(1) + ResourceStrings.GetString(82438990) + column2(1) + ResourceStrings.GetString(82438990) + column3(1) + ResourceStrings.GetString(82438990) + column4(1) + ResourceStrings.GetString(82438990) + column5(1) + ResourceStrings.GetString(82438990) + column6(1))
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82438990) + CStr(cor1) + ResourceStrings.GetString(82438990) + column1(2) + ResourceStrings.GetString(82438990) + column2(2) + ResourceStrings.GetString(82438990) + column3(2) + ResourceStrings.GetString(82438990) + column4(2) + ResourceStrings.GetString(82438990) + column5(2) + ResourceStrings.GetString(82438990) + column6(2))
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82438990) + CStr(cor1) + ResourceStrings.GetString(82438990) + column1(3) + ResourceStrings.GetString(82438990) + column2(3) + ResourceStrings.GetString(82438990) + column3(3) + ResourceStrings.GetString(82438990) + column4(3) + ResourceStrings.GetString(82438990) + column5(3) + ResourceStrings.GetString(82438990) + column6(3))
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Jam_Tray1 + ResourceStrings.GetString(82438990) + CStr(cor1) + ResourceStrings.GetString(82438990) + column1(4) + ResourceStrings.GetString(82438990) + column2(4) + ResourceStrings.GetString(82438990) + column3(4) + ResourceStrings.GetString(82438990) + column4(4) + ResourceStrings.GetString(82438990) + column5(4) + ResourceStrings.GetString(82438990) + column6(4))

                ' Count() - 1 picks the last element of each history split, and a response ending
                ' in CR makes that element an empty string. If the Catch runs before this point,
                ' both values stay empty and are saved empty.
                lastCounterValue = historyValues(historyValues.Count() - 1)
                lastCounterLabel = historyLabels(historyLabels.Count() - 1)
            Catch ex As Exception
                ' Each error block is framed by the same separator line at start and end, with
                ' timestamped message and exception lines in between; GravaLogError is then called
                ' on the accumulated _errorLog before the method continues.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82378725))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alertas and Eventos are class-level results. These calls sit outside the inner Try,
            ' so an SnmpException here reaches the outer Catch and skips saving; the events call
            ' also receives Jam_Tray1 and cor1 from this poll.
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, Jam_Tray1, _deviceName, _deviceSerial, cor1)

            Try
                ' Both the first word of the index-0 value and its full text are passed.
                WriteXMLData(address, community, version, DeviceString(0), resultadosds, Jam_Tray1, SnmpTimeString)
                ' Argument positions match the basic poll's call: Jam_Tray2 fills the slot where
                ' that call passes DeviceInfo, and lastCounterValue and lastCounterLabel fill the
                ' two slots where it passes empty strings.
                SaveInventoryReport(_deviceName, _deviceSerial, SnmpTimeString, DeviceString(0), resultadosds, Jam_Tray1, Jam_Tray2, deviceID, statusImpressoraText, lastCounterValue, lastCounterLabel, address, model, reportField1, reportField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when the GET or a later SNMP call fails. The address is logged with the
            ' message so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Lighter poll with eight OIDs, two report lines, no detail lines and no web reads, plus one
    ''' toner call. It then runs the same alert, event and save steps as PollDeviceFull2.
    ''' </summary>
    Private Sub PollDeviceBasic2(ByVal address As String, ByVal community As String, ByVal version As String, ByVal tempo As Boolean)


        ' As in the full poll, only SnmpException is caught at this level; conversion or index
        ' errors propagate to the caller.
        Try

            Dim packet As Object
            Dim resultadosds As String
            Dim communityString As New OctetString(community) 'Community

            Dim agentParams As AgentParameters
            agentParams = New AgentParameters(communityString)

            ' This reportField1 text comes from a different resource than the full poll's.
            Dim reportField1 As String = ResourceStrings.GetString(82439336)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)

            Dim SnmpTimeString As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Cleared as in the full poll, but this routine adds nothing to _detailLines, so that
            ' list is empty when it finishes.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matches the same three resource strings as the full poll, so a version string
            ' accepted by one routine is accepted by the other.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)


            Dim pdu As New Pdu(PduType.Get)


            ' The first four OIDs equal the full poll's, so indexes 0 to 3 are read the same way.
            ' Indexes 4 to 7 differ; index 7 here is the OID at index 9 in the full poll.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82370678))
            pdu.VbList.Add(ResourceStrings.GetString(82371448))


            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' This text feeds DeviceString, the toner call and both save calls.
            resultadosds = packet.Pdu.VbList(0).Value.ToString()
            Dim DeviceString() As String = resultadosds.Split(New [Char]() {" "c})

            Dim model123 As String = packet.Pdu.VbList(1).Value.ToString()
            Dim DeviceID As String = packet.Pdu.VbList(2).Value.ToString()

            Dim statusImpressoraText As String = String.Empty
            Dim statusImpressora As String = packet.Pdu.VbList(3).Value.ToString()
            Select Case statusImpressora
                Case ResourceStrings.GetString(82437027)
                    statusImpressoraText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressoraText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressoraText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressoraText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressoraText = ResourceStrings.GetString(82436943)
            End Select

            ' Index 4 is kept as raw text, unlike the full poll, which hex-decodes index 4; here
            ' index 5 gets the strip-and-decode treatment.
            Dim Leituras_Id As String = packet.Pdu.VbList(4).Value.ToString()
            Dim DeviceInfo As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt fails with InvalidCastException on non-numeric text, which escapes the
            ' SnmpException handler.
            Dim Leituras As Integer = CInt(packet.Pdu.VbList(6).Value.ToString())
            Dim Hard_Drive_Montado As Int32 = CInt(packet.Pdu.VbList(7).Value.ToString())

            ' Both stay empty. They fill the two SaveInventoryReport slots where the full poll
            ' passes the last history value and label.
            Dim Alertas_Stuff As String = String.Empty
            Dim Drum_ID As String = String.Empty

            ' Built like the full poll's report lines, with Leituras_Id in place of Jam_Tray1. The
            ' first line uses the same label resource as the full poll's first line, and the
            ' second uses its own.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Leituras_Id + ResourceStrings.GetString(82436922) + CStr(Leituras))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + SnmpTimeString + ResourceStrings.GetString(82438990) + Leituras_Id + ResourceStrings.GetString(82437526) + CStr(Hard_Drive_Montado))

            ' Passes the device identity, the index-0 text, Leituras_Id, Leituras and a trailing
            ' 0. It has no inner Try, so an SnmpException from it skips alerts, events and saving.
            HP_TonerOnly_Black_SNMP(address, community, version, _deviceName, _deviceSerial, resultadosds, Leituras_Id, Leituras, 0)

            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, Leituras_Id, _deviceName, _deviceSerial, Leituras)

            ' If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                WriteXMLData(address, community, version, DeviceString(0), resultadosds, Leituras_Id, SnmpTimeString)
                SaveInventoryReport(_deviceName, _deviceSerial, SnmpTimeString, DeviceString(0), resultadosds, Leituras_Id, DeviceInfo, DeviceID, statusImpressoraText, Alertas_Stuff, Drum_ID, address, model123, reportField1, reportField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Same framing as the full poll's SNMP error block but with its own message resource,
            ' so the log shows which routine failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82374786))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try


    End Sub

End Class
