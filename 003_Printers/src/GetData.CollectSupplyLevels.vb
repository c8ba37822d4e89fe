' Queries one printer over SNMP for toner, belt and fuser readings and turns each reading into a
' report line and a stored record. CollectSupplyLevels first builds agent parameters from the
' community and version text. It then sends one Get request whose object identifiers are added in
' a fixed order, and reads the response by position in groups of three entries per supply. Each
' group is parsed inside its own Try, so a bad entry costs only that supply. The routine appends
' to _detailLines, reads _deviceName and _deviceSerial, and writes through SaveSupplyLevel and
' _logger, all of which it shares with other parts of the partial GetData class.
Imports System.Management
Imports System.ServiceProcess
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData
    ''' <summary>
    ''' Reads six supplies (cyan, magenta, yellow and black toner, belt, fuser) from the printer in
    ''' a single SNMP Get. Each supply that parses becomes one report line and one SaveSupplyLevel
    ''' call. A supply that fails is logged and skipped, and the others still run.
    ''' </summary>
    Private Sub CollectSupplyLevels(ByVal ipText As String, _
               ByVal community As String, _
               ByVal versionText As String, _
               ByVal colorCounter As Integer, _
               ByVal monoCounter As Integer, _
               ByVal modelText As String, _
               ByVal locationText As String)
        ' Only SnmpException is caught at this level. Any other exception raised outside the
        ' per-supply blocks leaves the method and reaches the caller, for example a
        ' NullReferenceException when versionText is Nothing.
        Try
            Dim pdu As Pdu
            Dim result As Object
            Dim location As String
            Dim supplyName As String
            Dim supplyPart As String
            Dim supplyType As String
            Dim percentLeft As Integer
            Dim supplyColor As String
            Dim Parts() As String
            Dim timeStamp As String
            Dim model As String
            Dim extraText As String
            Dim sourceTag As String
            Dim agentParams As AgentParameters
            ' The community string is wrapped as an OctetString because that is the form
            ' AgentParameters takes; it is the only credential placed on the parameters.
            Dim octets As OctetString = New OctetString(community)
            agentParams = New AgentParameters(octets)
            ' The timestamp is taken once, before the request, so all six report lines and saved
            ' records from one call share the same value, formatted by a pattern held in the
            ' resources.
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' versionText is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in the input do not affect which case is chosen. If the text
            ' matches no case, agentParams.Version is left as the constructor set it.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select
            ' The address text is parsed by the SnmpSharpNet IpAddress type and then converted to
            ' System.Net.IPAddress for UdpTarget.
            Dim address As IpAddress = New IpAddress(ipText)
            ' The UdpTarget arguments are the agent port 161, a 2000 ms timeout and one retry, so
            ' a silent printer gets one attempt plus one retry, each waiting up to 2000 ms.
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            ' A single Get request carries every object identifier, so all supplies come back in
            ' one round trip.
            pdu = New Pdu(PduType.Get)
            ' The order of these Add calls fixes the response positions read below: 0 to 2 for
            ' cyan, 3 to 5 magenta, 6 to 8 yellow, 9 to 11 black, 12 to 14 belt and 15 to 17
            ' fuser. Inserting or removing an identifier ahead of any of them shifts every index
            ' used later.
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82439731))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))
            pdu.VbList.Add(ResourceStrings.GetString(82398913))
            pdu.VbList.Add(ResourceStrings.GetString(82402605))
            pdu.VbList.Add(ResourceStrings.GetString(82398855))
            pdu.VbList.Add(ResourceStrings.GetString(82398882))
            pdu.VbList.Add(ResourceStrings.GetString(82402574))
            pdu.VbList.Add(ResourceStrings.GetString(82398808))
            pdu.VbList.Add(ResourceStrings.GetString(82403043))
            pdu.VbList.Add(ResourceStrings.GetString(82403012))
            pdu.VbList.Add(ResourceStrings.GetString(82402969))
            pdu.VbList.Add(ResourceStrings.GetString(82402938))
            pdu.VbList.Add(ResourceStrings.GetString(82402911))
            pdu.VbList.Add(ResourceStrings.GetString(82402864))
            Try
                ' Request blocks until the agent answers or the retries run out. Its returned
                ' packet replaces result, and every late-bound read below works on that returned
                ' object.
                result = target.Request(pdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws, before the
                ' exception reaches the outer catch.
                target.Close()
            End Try
            ' sourceTag, model and location stay fixed for the whole call and are passed unchanged
            ' to every SaveSupplyLevel below.
            sourceTag = ResourceStrings.GetString(82402837)
            model = modelText
            location = locationText
            Try
                ' The first entry of a group is text. It is read through three late-bound property
                ' accesses, the middle one indexed by position 0. A configured substring is then
                ' replaced and the result is split on '@' into name and part. Text with no '@'
                ' gives one element, so Parts(1) throws IndexOutOfRangeException and this block's
                ' catch skips cyan.
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = Parts(0).Trim
                supplyPart = Parts(1).Trim
                ' The percentage is the third entry divided by the second, times 100. VB's / on
                ' Integers gives a Double, so 1500 / 6000 * 100 = 25, and 1 / 3 * 100 = 33.33
                ' becomes 33. CInt rounds halves to even, so 1 / 40 * 100 = 2.5 becomes 2. A
                ' second entry of 0 gives infinity or NaN, CInt then throws OverflowException, and
                ' the supply is logged and skipped. Non-numeric text throws InvalidCastException
                ' the same way. Negative entries pass through as a negative percentage.
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                ' The extra field is always empty here, but it still takes its slot in the report
                ' line, so the column count stays fixed.
                extraText = String.Empty
                supplyColor = _dh.Color_Cyan
                supplyType = _dh.Toner
                ' Report fields are joined by one separator from the resources in this order:
                ' device name, serial, timestamp, location, counter, supply name, part, extra,
                ' type, percent, color. Anything that reads _detailLines depends on that order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                ' The same values go to SaveSupplyLevel together with model and sourceTag, but in
                ' a different argument order than the report line.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, colorCounter, supplyPart, percentLeft)
            Catch ex As Exception
                ' The catch writes six trace lines. The same marker line comes first and last,
                ' with a supply-specific label and the model, then the IP, location and exception
                ' message in between. If SaveSupplyLevel was what failed, the report line for this
                ' supply has already been added.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403316) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Magenta repeats the cyan steps on positions 3 to 5: text at 3, divisor at 4,
            ' dividend at 5.
            Try
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = Parts(0).Trim
                supplyPart = Parts(1).Trim
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                extraText = String.Empty
                supplyColor = _dh.Color_Magenta
                supplyType = _dh.Toner
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, colorCounter, supplyPart, percentLeft)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403273) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Yellow uses positions 6 to 8 in the same pattern: text, divisor, dividend.
            Try
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = Parts(0).Trim
                supplyPart = Parts(1).Trim
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                extraText = String.Empty
                supplyColor = _dh.Color_Yellow
                supplyType = _dh.Toner
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, colorCounter, supplyPart, percentLeft)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403247) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Black uses positions 9 to 11. It is the only supply reported with monoCounter
            ' instead of colorCounter.
            Try
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = Parts(0).Trim
                supplyPart = Parts(1).Trim
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                extraText = String.Empty
                supplyColor = _dh.Color_Black
                supplyType = _dh.Toner
                ' monoCounter appears both in this report line and in the SaveSupplyLevel call
                ' below, so the two outputs carry the same counter.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & monoCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, monoCounter, supplyPart, percentLeft)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403202) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Belt uses positions 12 to 14 and, like the toners, needs an '@' in its text. It
            ' takes Color_Na as its color and still reports colorCounter.
            Try
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                supplyName = Parts(0).Trim
                supplyPart = Parts(1).Trim
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                extraText = String.Empty
                supplyColor = _dh.Color_Na
                supplyType = _dh.Belt
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, colorCounter, supplyPart, percentLeft)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403174) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            Try
                ' The fuser text at position 15 is split without the substring replacement. Only
                ' Parts(0) is used, so text with no '@' still succeeds here.
                Parts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                    Split("@"c)
                supplyName = Parts(0).Trim
                ' The part field is set empty for the fuser, so its report line and record always
                ' carry an empty part value.
                supplyPart = String.Empty
                ' Positions 17 and 16 give the fuser percentage by the same formula, with the same
                ' OverflowException on a zero divisor.
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString) / _
                    CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                extraText = String.Empty
                supplyColor = _dh.Color_Na
                supplyType = _dh.Fuser
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & percentLeft & ResourceStrings.GetString(82438990) & supplyColor)
                ' Fuser, like belt, is saved with colorCounter rather than monoCounter.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, model, sourceTag, location, supplyType, supplyColor, supplyName, colorCounter, supplyPart, percentLeft)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403141) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & location)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpException
            ' The per-supply catches take every Exception, so this one is reached only for an
            ' SnmpException raised outside them, including from Request. It logs modelText and
            ' locationText because model and location are only assigned after the request returns.
            ' No report lines are added for the printer in that case.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82403107) & modelText)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipText)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & locationText)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub
End Class
