' Polls network printers over SNMP for supply levels, counters and device identity, and turns each
' reply into a delimited text line plus a persisted record. Each poll method builds agent
' parameters from the community string and the version text, sends one Get request to UDP port
' 161, closes the target, and then reads the reply entries by position. The two supply methods
' append one line per supply to the shared _detailLines list and pass the same values to
' SaveSupplyLevel. ReadPrinterStatus3 resets _reportLines, writes one device line, and hands the
' identity fields to WriteXMLData and SaveInventoryReport. Device name and serial come from the
' fields _deviceName and _deviceSerial, so those fields must hold the current device before a
' call.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Util
Imports System.ComponentModel
Imports SnmpSharpNet
Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData


    ''' <summary>
    ''' Reads one supply's description, maximum capacity and current level, and turns the level into
    ''' a whole percentage of capacity. Supply metadata such as model, type, colour and IDs is
    ''' passed in and copied unchanged into the output line and the saved record.
    ''' </summary>
    Private Sub PollPrinterStatus(ByVal tcp_Address As String, ByVal tcp_Comunity As String, ByVal tcp_Versao As String, ByVal supplyModel As String, ByVal blackCount As Integer, ByVal colorCount As Integer, ByVal oidDescription As String, ByVal oidMaxCapacity As String, ByVal oidLevel As String, ByVal supplyType As String, ByVal colorName As String, ByVal deviceId As String, ByVal deviceModel As String, ByVal deviceSerialNumber As String, ByVal supplyId As String)
        Try
            Dim _Packet As Object
            Dim _AgentParam As SnmpSharpNet.AgentParameters
            Dim _Pdu As SnmpSharpNet.Pdu
            Dim description As String
            Dim level As Integer, count As Integer
            Dim versionText As String, partNumber As String, model As String
            Dim parts() As String
            Dim typeText As String, colorText As String

            'Atribui Valores para o VariableBinding
            Dim agent As New OctetString(tcp_Comunity)
            ' The community string is the only credential set. The Select below adds just the
            ' protocol version.
            _AgentParam = New AgentParameters(agent)
            model = supplyModel
            versionText = tcp_Versao.ToUpper.Trim()

            ' The version text is upper-cased and trimmed first, so input such as " v2 " is
            ' compared in normalised form. The packet created in each branch is replaced by the
            ' result of Request. If no case matches, the agent parameters keep their default
            ' version.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    _AgentParam.Version = SnmpVersion.Ver1
                    _Packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    _AgentParam.Version = SnmpVersion.Ver2
                    _Packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    _AgentParam.Version = SnmpVersion.Ver3
                    _Packet = New SnmpV3Packet()
            End Select

            Dim _Agent As New SnmpSharpNet.IpAddress(tcp_Address)
            ' SnmpSharpNet UdpTarget arguments: peer address, port 161, a 2000 ms timeout and 1
            ' retry. An unreachable printer therefore costs a few seconds before an SnmpException
            ' ends the method.
            Dim _Target As New UdpTarget(CType(_Agent, System.Net.IPAddress), 161, 2000, 1)
            _Pdu = New Pdu(PduType.Get)

            ' The order of these three OIDs sets the reply positions read below: 0 is the
            ' description, 1 is the maximum capacity and 2 is the level.
            _Pdu.VbList.Add(oidDescription)
            _Pdu.VbList.Add(oidMaxCapacity)
            _Pdu.VbList.Add(oidLevel)

            'coleta os dados.
            Try
                _Packet = _Target.Request(_Pdu, _AgentParam)
            Finally
                ' Closing in Finally releases the socket even when Request throws. The exception
                ' still reaches the outer SnmpException handler.
                _Target.Close()
            End Try

            ' Black, black K2 and the colour set in _dh.Color_Na all use blackCount. Every other
            ' colour name uses colorCount, and the chosen value is written out as the supply's
            ' count.
            Dim isBlack As Boolean = colorName.Equals(_dh.Color_Black) Or colorName.Equals(_dh.Color_Black_K2) Or colorName.Equals(_dh.Color_Na)
            If isBlack Then
                count = blackCount
            Else
                count = colorCount
            End If

            'Trata os Valores Obtidos
            description = String.Empty
            Try
                ' Reads reply entry 0 through three late-bound property lookups whose names come
                ' from the resource table. The text is trimmed, one resource substring is
                ' replaced, commas become spaces, and the result is split on ';'. For example,
                ' "Black Toner;AB12" gives description "Black Toner" and part number "AB12".
                parts = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                description = parts(0)
                Dim emptyText As String = String.Empty
                Try
                    ' A description without ';' yields a single part, and the
                    ' IndexOutOfRangeException is absorbed here, leaving the part number empty.
                    partNumber = parts(1)
                Catch ex As Exception
                    partNumber = String.Empty
                End Try
                typeText = supplyType
                colorText = colorName
                level = 0
                ' A negative level, or a negative max capacity, keeps the level as reported and not
                ' scaled, so it never turns into a negative percentage.
                Dim isNegative As Boolean = CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()) < 0 OrElse CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()) < 0
                ' Entry 2 and entry 1 are each read and converted with CInt. A non-numeric value
                ' throws, is caught by the inner handler, and then neither a line nor a record is
                ' written.
                If isNegative Then
                    level = CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Else
                    ' VB "/" divides as Double before CInt rounds, so level 45 with capacity 180
                    ' gives 0.25 × 100 = 25. Level 1 with capacity 3 gives 33.33, which rounds to
                    ' 33. A capacity of 0 with a positive level gives Infinity, CInt overflows,
                    ' and the supply is only logged.
                    level = CInt(CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                End If
                ' Eleven fields joined by one resource separator, in this order: device name,
                ' serial, model, supply id, count, description, part number, an always-empty
                ' field, type, level and colour. Readers of _detailLines depend on this column
                ' order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & deviceSerialNumber & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & CStr(count) & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & emptyText & ResourceStrings.GetString(82438990) & typeText & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorText)
                ' Receives the same values as the text line, plus deviceId and deviceModel, which
                ' appear only here.
                SaveSupplyLevel(_deviceName, deviceSerialNumber, model, deviceId, deviceModel, supplyId, typeText, colorText, description, count, partNumber, level)
            Catch ex As Exception
                ' Three trace entries share one key built from deviceId and supplyId. The
                ' description logged is whatever was parsed before the failure, and it is empty if
                ' entry 0 itself failed.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ResourceStrings.GetString(82438937) & description & ResourceStrings.GetString(82414465) & colorName)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ResourceStrings.GetString(82439418) & deviceId & ResourceStrings.GetString(82414465) & supplyId)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ex.Message)
            End Try
        Catch exc As SnmpException
            ' Only SNMP failures are caught here. Other exceptions raised before the inner Try,
            ' such as an unparsable address, leave the method.
            _logger.TraceLog(ResourceStrings.GetString(82390112), ResourceStrings.GetString(82439368) & exc.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same request and parsing as PollPrinterStatus, except that reply entry 2 is stored as-is.
    ''' The result is a raw counter value, not a percentage of capacity.
    ''' </summary>
    Private Sub PollPrinterCounters(ByVal tcp_Address As String, ByVal tcp_Comunity As String, ByVal tcp_Versao As String, ByVal supplyModel As String, ByVal blackCount As Integer, ByVal colorCount As Integer, ByVal oidDescription As String, ByVal oidMaxCapacity As String, ByVal oidLevel As String, ByVal supplyType As String, ByVal colorName As String, ByVal deviceId As String, ByVal deviceModel As String, ByVal deviceSerialNumber As String, ByVal supplyId As String)
        Try
            Dim _Packet As Object
            Dim _AgentParam As SnmpSharpNet.AgentParameters
            Dim _Pdu As SnmpSharpNet.Pdu
            Dim description As String
            Dim count As Integer
            Dim versionText As String, partNumber As String, model As String
            Dim parts() As String
            Dim typeText As String, colorText As String
            Dim level As Integer

            'Atribui Valores para o VariableBinding
            Dim agent As New OctetString(tcp_Comunity)
            _AgentParam = New AgentParameters(agent)
            model = supplyModel
            versionText = tcp_Versao.ToUpper.Trim()

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    _AgentParam.Version = SnmpVersion.Ver1
                    _Packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    _AgentParam.Version = SnmpVersion.Ver2
                    _Packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    _AgentParam.Version = SnmpVersion.Ver3
                    _Packet = New SnmpV3Packet()
            End Select

            Dim _Agent As New SnmpSharpNet.IpAddress(tcp_Address)
            Dim _Target As New UdpTarget(CType(_Agent, System.Net.IPAddress), 161, 2000, 1)
            _Pdu = New Pdu(PduType.Get)

            _Pdu.VbList.Add(oidDescription)
            _Pdu.VbList.Add(oidMaxCapacity)
            _Pdu.VbList.Add(oidLevel)

            'coleta os dados.
            Try
                _Packet = _Target.Request(_Pdu, _AgentParam)
            Finally
                _Target.Close()
            End Try

            Dim isBlack As Boolean = colorName.Equals(_dh.Color_Black) Or colorName.Equals(_dh.Color_Black_K2) Or colorName.Equals(_dh.Color_Na)
            If isBlack Then
                count = blackCount
            Else
                count = colorCount
            End If

            'Trata os Valores Obtidos
            description = String.Empty
            Try
                parts = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                description = parts(0)
                Dim emptyText As String = String.Empty
                Try
                    partNumber = parts(1)
                Catch ex As Exception
                    partNumber = String.Empty
                End Try
                typeText = supplyType
                colorText = colorName
                ' Capacity at entry 1 is requested but never used, so a capacity of zero or a
                ' negative capacity cannot cause a failure here.
                level = CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Same eleven-column layout as the status method, so both kinds of rows can share
                ' _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & deviceSerialNumber & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & supplyId & ResourceStrings.GetString(82438990) & CStr(count) & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & emptyText & ResourceStrings.GetString(82438990) & typeText & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorText)
                SaveSupplyLevel(_deviceName, deviceSerialNumber, model, deviceId, deviceModel, supplyId, typeText, colorText, description, count, partNumber, level)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ResourceStrings.GetString(82438937) & description & ResourceStrings.GetString(82414465) & colorName)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ResourceStrings.GetString(82439418) & deviceId & ResourceStrings.GetString(82414465) & supplyId)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyId, ex.Message)
            End Try
        Catch exc As SnmpException
            ' A timeout or SNMP error produces one trace entry, without the device or supply
            ' identifiers.
            _logger.TraceLog(ResourceStrings.GetString(82390112), ResourceStrings.GetString(82439368) & exc.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Collects identity and page-count data for one printer in a single nine-OID request. It
    ''' records the result as a report line, an XML write and an inventory record.
    ''' </summary>
    Private Sub ReadPrinterStatus3(ByVal tcp_Address As String, ByVal tcp_Comunity As String, ByVal tcp_Versao As String)
        Try
            Dim _Packet As Object
            Dim _Pdu As SnmpSharpNet.Pdu
            Dim statusText As String
            Dim _AgentParam As SnmpSharpNet.AgentParameters
            Dim collectDate As String, resultText As String, versionText As String, manufacturer As String
            Dim modelParts() As String

            'Atribui Valores para o VariableBinding
            Dim agent As New OctetString(tcp_Comunity)
            _AgentParam = New AgentParameters(agent)
            Dim firstExtra As String = ResourceStrings.GetString(82439336)
            Dim secondExtra As String = ResourceStrings.GetString(82439333)
            ' Formatted once so the report line, the XML data and the inventory record all carry
            ' the same collection timestamp. Error entries below take a fresh DateTime.Now
            ' instead.
            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Cleared before polling, so after a successful call _reportLines holds only this
            ' device's line.
            _reportLines.Clear()
            versionText = tcp_Versao.ToUpper.Trim()

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    _AgentParam.Version = SnmpVersion.Ver1
                    _Packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    _AgentParam.Version = SnmpVersion.Ver2
                    _Packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    _AgentParam.Version = SnmpVersion.Ver3
                    _Packet = New SnmpV3Packet()
            End Select

            Dim _Agent As New SnmpSharpNet.IpAddress(tcp_Address)
            Dim _Target As New UdpTarget(CType(_Agent, System.Net.IPAddress), 161, 2000, 1)
            _Pdu = New Pdu(PduType.Get)

            ' Reply positions follow this order, 0 through 8. The code below reads positions 0, 1,
            ' 3, 4, 5, 6, 7 and 8.
            _Pdu.VbList.Add(ResourceStrings.GetString(82412720))
            _Pdu.VbList.Add(ResourceStrings.GetString(82392063))
            _Pdu.VbList.Add(ResourceStrings.GetString(82392030))
            _Pdu.VbList.Add(ResourceStrings.GetString(82391976))
            _Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            _Pdu.VbList.Add(ResourceStrings.GetString(82397990))
            _Pdu.VbList.Add(ResourceStrings.GetString(82398015))
            _Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            _Pdu.VbList.Add(ResourceStrings.GetString(82439184))

            'coleta os dados.
            Try
                _Packet = _Target.Request(_Pdu, _AgentParam)
            Finally
                _Target.Close()
            End Try

            'Trata os Valores Obtidos
            manufacturer = ResourceStrings.GetString(82364652)
            ' Only the first ';'-separated part of entry 0 is used as the model, after trimming.
            ' For example, "Model X;extra" gives "Model X".
            modelParts = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            resultText = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim thirdValue As String = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim fourthValue As String = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim fifthValue As String = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim sixthValue As String = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' A non-numeric page count throws InvalidCastException outside both handlers, so it
            ' propagates to the caller and no line is added.
            Dim pageCount As Integer = CInt(CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            statusText = CallByName(CallByName(CallByName(_Packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case statusText
                Case ResourceStrings.GetString(82437027), ResourceStrings.GetString(82437019), ResourceStrings.GetString(82437011), ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The separator before the page count comes from a different resource string than the
            ' separator between the other fields.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & resultText & ResourceStrings.GetString(82436922) & CStr(pageCount))

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped. The inventory call
                ' passes empty strings in the seventh and ninth positions.
                WriteXMLData(tcp_Address, tcp_Comunity, tcp_Versao, manufacturer, modelParts(0).Trim(), resultText, collectDate)
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, manufacturer, modelParts(0).Trim(), resultText, String.Empty, fourthValue, String.Empty, fifthValue, sixthValue, tcp_Address, thirdValue, firstExtra, secondExtra)
            Catch exc As Exception
                ' Each error block starts and ends with the same resource line and has timestamped
                ' lines in between. GravaLogError is called right after each block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try
        Catch exc As SnmpException
            ' The SNMP failure block also records the address, so the unresponsive printer can be
            ' identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & tcp_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try
    End Sub


    ''' <summary>
    ''' Delegates to QueryValueText with a fixed query key from the resource table. Any exception is
    ''' discarded, so the caller gets no sign of failure and nothing is logged here.
    ''' </summary>
    Private Sub RunPrinterPoll(ByVal tcp_Address As String, ByVal tcp_Comunity As String, ByVal tcp_Versao As String)
        Try
            QueryValueText(tcp_Address, tcp_Comunity, tcp_Versao, ResourceStrings.GetString(82442456))
        Catch
        End Try
    End Sub


End Class
