' Polls a single printer with one SNMP Get request of twelve object identifiers, then pulls six
' supply readings out of the reply (cyan, magenta, yellow, black, maintenance kit and waste) by
' fixed positions. Each reading has its own Try block, so a missing or non-numeric value for one
' supply is logged and the remaining supplies are still recorded. Rows go to both the shared
' _detailLines list and SaveSupplyLevel, using device identity fields (_deviceName, _deviceSerial)
' and label values from _dh that other parts of the partial class supply. The outer handler
' catches only SnmpSharpNet exceptions, which in practice come from building the target or sending
' the request.
Imports System.Data
Imports System.Management

Imports TorneRo.Resources.Library


Imports System.Runtime.InteropServices

Imports System.Text

Imports SnmpSharpNet 'For Printers

Partial Public Class GetData

    ''' <summary>
    ''' Queries one printer once over SNMP and turns six values of the reply into supply rows, each
    ''' added to _detailLines and passed to SaveSupplyLevel. The call builds its own target and agent
    ''' settings, so nothing is kept between calls.
    ''' </summary>
    Private Sub QuerySupplies(ByVal ip As String, ByVal snmp As String, ByVal snmpver As String, _
        ByVal model As String, ByVal snmpv As String, ByVal perpage As Integer, ByVal ppperc As Integer)

        ' Only SnmpException is caught here. Any other exception raised outside the six supply
        ' blocks, such as one from address parsing or conversion, propagates to the caller.
        Try
            ' The snmp argument becomes the community octet string that the agent parameters send
            ' with the request.
            Dim snmpobj As OctetString = New OctetString(snmp)
            Dim agentparam As AgentParameters = New AgentParameters(snmpobj)
            ' snmpsc is declared As Object so it can hold whichever packet type the version
            ' selects and, later, the reply. It is read through CallByName, so member lookups on
            ' it are resolved at run time.
            Dim snmpsc As Object, ctrtime As String, suppliestype As String
            Dim seriesdesc As String, pagecount As Integer
            Dim colorbk As String, colorcy As String
            Dim colorinktype As String, colorname As String, colorperc As Integer
            ' The timestamp is taken once, before the request, so all six rows written by this
            ' call carry the same time value.
            ctrtime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            'Set SNMP version
            Select Case snmpver.ToUpper().Trim()
                ' The input version is trimmed and upper-cased before matching. If no case
                ' matches, agentparam keeps the version it was constructed with and snmpsc stays
                ' Nothing until the request assigns it.
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    snmpsc = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    snmpsc = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    snmpsc = New SnmpV3Packet

            End Select

            ' The SnmpSharpNet address is built from the string and then cast to
            ' System.Net.IPAddress, which is the type the UdpTarget constructor takes.
            Dim ipaddr As IpAddress = New IpAddress(ip)
            ' Standard SNMP port 161, a 2000 ms timeout and one retry. An unresponsive printer
            ' therefore delays this call before the request fails.
            Dim target As UdpTarget = New UdpTarget(CType(ipaddr, System.Net.IPAddress), 161, 2000, 1)

            ' All twelve OIDs go out in one Get PDU. The supply blocks below read the reply by
            ' fixed positions 1, 3, 5, 7, 9 and 11, so the order and count of these additions must
            ' stay aligned with those positions.
            Dim request As Pdu = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82398855))
            request.VbList.Add(ResourceStrings.GetString(82398882))
            request.VbList.Add(ResourceStrings.GetString(82398808))
            request.VbList.Add(ResourceStrings.GetString(82403043))
            request.VbList.Add(ResourceStrings.GetString(82402969))

            Try
                ' The reply replaces whatever packet object the version selection put in snmpsc.
                ' The Finally closes the UDP socket whether the request returns or throws, and a
                ' thrown SnmpException still reaches the outer handler afterwards.
                snmpsc = target.Request(request, agentparam)
            Finally
                target.Close()
            End Try

            ' One supplies-type value is set here and shared by every row this call saves.
            suppliestype = ResourceStrings.GetString(82364652)

            'Cyan Ink:
            Try
                ' Colour ink rows use perpage as their page count. Black uses ppperc, and the
                ' maintenance kit and waste rows use the sum of the two.
                seriesdesc = ResourceStrings.GetString(82364632)
                pagecount = perpage
                colorbk = String.Empty
                colorcy = String.Empty
                colorinktype = _dh.Solid_Ink
                colorname = _dh.Color_Cyan
                ' The percentage is read through three chained late-bound member gets on the
                ' reply, with position 1 passed as the index to the middle one. The result is
                ' converted to text and then to Integer by CInt. A value of "85" gives 85, while
                ' text that is not numeric throws and jumps to the Catch, so nothing is added or
                ' saved for this supply.
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                ' Eleven fields are joined with the same separator in a fixed order: name, serial,
                ' time, model, page count, description, colorbk, colorcy, ink type, percentage and
                ' colour name. colorcy appears only in this line, while snmpv and suppliestype
                ' appear only in the saved row.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                ' The detail line is added before saving. If SaveSupplyLevel throws, the line
                ' stays in _detailLines even though the Catch below runs.
                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                ' Logs version, address, model and the exception message between two matching
                ' marker entries, then falls through to the next supply block instead of stopping
                ' the method.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            'Magenta Ink:
            Try
                ' Magenta repeats the cyan steps but reads position 3 of the reply.
                seriesdesc = ResourceStrings.GetString(82364598)
                pagecount = perpage
                colorbk = String.Empty
                colorcy = String.Empty
                colorinktype = _dh.Solid_Ink
                colorname = _dh.Color_Magenta
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                ' Same logging as the cyan block, so a maintainer can only tell which supply
                ' failed from the exception message.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            'Yellow Ink:
            Try
                ' Yellow reads position 5 of the reply and still uses perpage as its page count.
                seriesdesc = ResourceStrings.GetString(82364571)
                pagecount = perpage
                colorbk = String.Empty
                colorcy = String.Empty
                colorinktype = _dh.Solid_Ink
                colorname = _dh.Color_Yellow
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            'Black Ink:
            Try
                seriesdesc = ResourceStrings.GetString(82364556)
                ' Black is the only ink row whose page count is ppperc rather than perpage. With
                ' perpage 1200 and ppperc 300, the black row records 300.
                pagecount = ppperc
                colorbk = String.Empty
                colorcy = String.Empty
                colorinktype = _dh.Solid_Ink
                colorname = _dh.Color_Black
                ' Position 7 of the reply supplies the black percentage.
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            'Maintenance Kit:
            Try
                seriesdesc = ResourceStrings.GetString(82364543)
                ' The maintenance kit counts both page figures. With perpage 1200 and ppperc 300,
                ' this row records 1500.
                pagecount = perpage + ppperc
                colorbk = String.Empty
                colorcy = String.Empty
                ' The ink-type field holds the maintenance-kit label, and the colour field holds
                ' the not-applicable colour value, because this row is not an ink.
                colorinktype = _dh.Maintenance_Kit
                colorname = _dh.Color_Na
                ' Position 9 of the reply supplies the maintenance kit percentage.
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            'Waste:
            Try
                seriesdesc = ResourceStrings.GetString(82364514)
                pagecount = perpage + ppperc
                colorbk = String.Empty
                colorcy = String.Empty
                ' The waste-tray label is passed through CStr before being stored in the string
                ' ink-type field, unlike the other blocks, which assign their labels directly.
                colorinktype = CStr(_dh.Xerox_Waste_Tray)
                colorname = _dh.Color_Na
                ' Position 11, the last odd position of the twelve-entry request, supplies the
                ' waste reading.
                colorperc = CInt(CallByName(CallByName(CallByName(snmpsc, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                ' Same eleven-field layout as the other rows, so every detail line from this
                ' method has the same field count and order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ctrtime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagecount & ResourceStrings.GetString(82438990) & seriesdesc & ResourceStrings.GetString(82438990) & colorbk _
                    & ResourceStrings.GetString(82438990) & colorcy & ResourceStrings.GetString(82438990) & colorinktype & ResourceStrings.GetString(82438990) & colorperc & ResourceStrings.GetString(82438990) & colorname)

                SaveSupplyLevel(_deviceName, _deviceSerial, ctrtime, snmpv, suppliestype, model, colorinktype, colorname, _
                    seriesdesc, pagecount, colorbk, colorperc)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & snmpv)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when creating the target or sending the request raises an SnmpException. The
            ' six supply blocks have not run, so no rows are added or saved for this printer. This
            ' log entry records the address and message but not the model or version.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364492))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try

    End Sub

End Class
