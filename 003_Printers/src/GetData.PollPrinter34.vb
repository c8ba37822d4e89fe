' Polls one printer over SNMP with a single GET of eighteen values and reads three page counters
' from its web interface. It records the results in the shared _reportLines and _detailLines
' lists, through SaveSupplyLevel, WriteXMLData and SaveInventoryReport, and in the Alertas and
' Eventos members. _reportLines is cleared first, and nothing else happens unless the SNMP reply
' arrives. Each later stage has its own handler, so a failing stage writes to _errorLog, calls
' GravaLogError, and the next stage still runs. Device identity comes from the _deviceName and
' _deviceSerial fields, and supply type and colour labels come from _dh.
Imports SnmpSharpNet
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.Mail
Imports System.Xml
Imports System.Management
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports TorneRo.Resources.Library


Partial Public Class GetData

#Region "Variaveis Privadas"

#End Region

#Region "Variaveis Publicas"

#End Region

#Region "Variaveis Privadas"

#End Region

#Region "Extração de Dados SNMPv1, SNMPv2 e SNMPv3"

    ''' <summary>
    ''' Extração dos dados M.P.S. de um determinado elemento de rede.
    ''' </summary>
    ''' <param name="pIpNode">IP do elemento de Rede</param>
    ''' <param name="pComm">Comunidade de Monitorização</param>
    ''' <param name="pVersion">Versão SNMP a utilizar</param>
    Private Sub PollPrinter34(ByVal pIpNode As String _
                                , ByVal pComm As String _
                                , ByVal pVersion As String _
                                , ByVal pTestData As Boolean)

        ' The outer handler catches only SnmpException; any other exception raised outside the
        ' inner Try blocks, such as a failing CInt on the status code, leaves the method to the
        ' caller.
        Try

            Dim Result As Object
            Dim pdu As Pdu
            Dim DeviceTag, CurrentDate As String
            Dim SupplyParts() As String
            Dim SupplyName, SupplySerial As String
            Dim Percent, Code As Integer
            Dim StatusText, FwLine1 As String
            Dim aparam As AgentParameters
            Dim DeviceDescription As String
            Dim Capacity, Level As Integer
            Dim HermesDate, SupplyNote As String

            ' AgentParameters carries the community as an OctetString and, once the Select below
            ' sets it, the SNMP version that target.Request uses.
            Dim entityParam As OctetString = New OctetString(pComm)
            aparam = New AgentParameters(entityParam)
            ' These two resource values are not used until the end, where they are handed
            ' unchanged to SaveInventoryReport.
            Dim DtInicPrinter As String = ResourceStrings.GetString(82439336)
            Dim TicketHistory As String = ResourceStrings.GetString(82437233)


            ' Two timestamps in different formats. CurrentDate goes into the report, detail lines
            ' and XML, and HermesDate goes into SaveSupplyLevel. Each reads the clock on its own,
            ' so they can differ slightly.
            CurrentDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            HermesDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Only _reportLines is reset for each poll; _detailLines is appended to later but is
            ' not cleared in this method.
            _reportLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in pVersion do not matter; if nothing matches, aparam keeps the
            ' version it was built with.
            Select Case pVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(pIpNode)
            ' Port 161 is the standard SNMP agent port, and the remaining arguments give a 2000 ms
            ' timeout and one retry, so an unresponsive device fails after a few seconds.
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

            ' One GET carries all eighteen variables. The reply's VbList is read by position
            ' below, so the order of these Add calls fixes what each index used later means.
            pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82406235))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82439731))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            ' The Finally closes the UDP socket whether the request returns or throws; a thrown
            ' SnmpException then goes to the outer handler and nothing is recorded for this
            ' device.
            Try
                Result = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try

            ' The description is a fixed resource value, not something read from the reply.
            DeviceDescription = ResourceStrings.GetString(82402837)

            ' Indices 0 to 4 are read out of order (0, 2, 4, 3, 1); each value depends on its
            ' position in the request list, not on the order of these statements.
            FwLine1 = Result.Pdu.VbList(0).Value.ToString()
            Dim VdLine1 As String = Result.Pdu.VbList(2).Value.ToString()
            Dim VdLine2 As String = Result.Pdu.VbList(4).Value.ToString()
            Dim CounterB As String = Result.Pdu.VbList(3).Value.ToString()
            DeviceTag = Result.Pdu.VbList(1).Value.ToString()
            ' CInt throws if this value is not numeric, and that exception is not an
            ' SnmpException, so it escapes the method.
            Code = CInt(Result.Pdu.VbList(5).Value.ToString())
            ' Three resource-defined substrings are removed from the value's text before
            ' HexToString converts it; the serial on the next line is cleaned the same way.
            Dim MacAdress As String = HexToString(Result.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim SerialHex As String = HexToString(Result.Pdu.VbList(16).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            StatusText = String.Empty
            ' The value at index 17 maps to one of five status texts; any other value leaves
            ' StatusText empty, and it is passed on that way to SaveInventoryReport.
            Select Case Result.Pdu.VbList(17).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            ' The summary line joins device name, serial, date and tag with the shared separator
            ' resource, then uses a different separator before the numeric code; the page-counter
            ' lines below share this layout but end with their own separator and count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82436922) & CStr(Code))

            ' All three web requests use the same URL built around the IP and differ only in their
            ' second argument. Because all of them run before any parsing, a failure in any one
            ' goes to the Catch below and none of the three counters is recorded.
            Try
                Dim docType() As String = Web_Request(ResourceStrings.GetString(82381403) + pIpNode + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406479)) _
                    .ToString.Split(CChar(vbCr))
                Dim copy() As String = Web_Request(ResourceStrings.GetString(82381403) + pIpNode + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406424)) _
                    .ToString.Split(CChar(vbCr))
                Dim scan() As String = Web_Request(ResourceStrings.GetString(82381403) + pIpNode + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406898)) _
                    .ToString.Split(CChar(vbCr))

                'Paginas Documento
                Try
                    ' Each response is split on carriage returns, and its second segment is taken
                    ' as the count; a short or non-numeric response throws here, and only this
                    ' counter is skipped, silently.
                    Dim qtdP As Integer = CInt(docType(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82437538) & CStr(qtdP))
                Catch ex As System.Exception
                End Try

                'Paginas Copiadas
                Try
                    Dim qtdP As Integer = CInt(copy(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82437526) & CStr(qtdP))
                Catch ex As System.Exception
                End Try

                'Paginas Scan
                Try
                    Dim qtdP As Integer = CInt(scan(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82437485) & CStr(qtdP))
                Catch ex As System.Exception
                End Try
            Catch ex As System.Exception
                ' Each error entry has the same shape: a bracket line, a timestamped heading, a
                ' timestamped line with the device IP, the timestamped exception message and a
                ' closing bracket line. GravaLogError is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406319))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIpNode)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Any failure in this block, including a non-numeric capacity or level, skips the rest
            ' of it; if the first supply fails, the second is never read or saved.
            Try
                SupplyParts = Result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                SupplyName = SupplyParts(0).Trim()
                Capacity = CInt(Result.Pdu.VbList(7).Value.ToString())
                Level = CInt(Result.Pdu.VbList(8).Value.ToString())
                SupplyNote = String.Empty

                Try
                    ' The text before the first "@" becomes the supply name and the text after it
                    ' the serial, so "ABC @ 123" gives "ABC" and "123". With no "@",
                    ' SupplyParts(1) is out of range, and the Catch uses the whole raw value,
                    ' without the replacement, as the name, plus a default serial.
                    SupplyParts = Result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                    SupplyName = SupplyParts(0).Trim()
                    SupplySerial = SupplyParts(1).Trim()
                Catch ex As System.Exception
                    SupplyName = Result.Pdu.VbList(6).Value.ToString()
                    SupplySerial = ResourceStrings.GetString(82406503)
                End Try

                Try
                    ' The / operator divides as Double and CInt rounds half to even. Level 3000
                    ' and Capacity 12000 give 25, while Level 1 and Capacity 8 give 12.5, which
                    ' rounds to 12. A zero capacity gives infinity or NaN, CInt throws, and the
                    ' Catch sets 0.
                    Percent = CInt(Level / Capacity * 100)
                Catch ex As System.Exception
                    Percent = 0
                End Try

                ' SupplyNote is always empty here. The line ends with the same type and colour
                ' labels from _dh that SaveSupplyLevel receives, so the detail line and the stored
                ' level agree.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82438990) & CStr(Code) & ResourceStrings.GetString(82438990) & SupplyName & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & SupplyNote & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CStr(Percent) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' Each supply is both added to _detailLines and saved through SaveSupplyLevel, with
                ' the supply type and colour taken from _dh.
                SaveSupplyLevel(_deviceName, _deviceSerial, HermesDate, FwLine1, DeviceDescription, DeviceTag, _dh.Toner, _dh.Color_Black, SupplyName, Code, SupplySerial, Percent)

                Try
                    ' The second supply uses indices 9 to 11, with capacity at 10 and level at 11;
                    ' the first supply has capacity at 7 and level at 8.
                    SupplyParts = Result.Pdu.VbList(9).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                    SupplyName = SupplyParts(0).Trim()
                    SupplySerial = SupplyParts(1).Trim()
                Catch ex As System.Exception
                    SupplyName = Result.Pdu.VbList(9).Value.ToString()
                    SupplySerial = ResourceStrings.GetString(82406503)
                End Try

                Level = CInt(Result.Pdu.VbList(11).Value.ToString())
                Capacity = CInt(Result.Pdu.VbList(10).Value.ToString())

                Try
                    Percent = CInt(Level / Capacity * 100)
                Catch ex As System.Exception
                    Percent = 0
                End Try

                ' This line has the same layout as the first detail line, but it is recorded and
                ' saved with _dh.Drum_Photoconductor as the supply type instead of the toner
                ' label.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceTag & ResourceStrings.GetString(82438990) & CStr(Code) & ResourceStrings.GetString(82438990) & SupplyName & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & SupplyNote & ResourceStrings.GetString(82438990) & _dh.Drum_Photoconductor & ResourceStrings.GetString(82438990) & CStr(Percent) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, HermesDate, FwLine1, DeviceDescription, DeviceTag, _dh.Drum_Photoconductor, _dh.Color_Black, SupplyName, Code, SupplySerial, Percent)
            Catch ex As System.Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82396814))
                ' Unlike the other handlers, this entry adds FwLine1 before the IP, so the log
                ' shows which device's supply data failed to parse.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & FwLine1 & ResourceStrings.GetString(82414481) & pIpNode)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            '+---------------------------------------+
            '             ALERTAS CABEÇALHO
            '+---------------------------------------+
            Alertas = GetDeviceAlerts(pIpNode, pComm, pVersion)

            '+---------------------------------------+
            '             EVENTS HISTORICO
            '+---------------------------------------+
            Eventos = _deviceEvents.GetDeviceAlerts(pIpNode, pComm, pVersion, DeviceTag, _deviceName, _deviceSerial, Code)


            ' The XML report and SaveInventoryReport share one handler. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this poll.
            Try

                '       XML Report
                WriteXMLData(pIpNode, pComm, pVersion, DeviceDescription, FwLine1, DeviceTag, CurrentDate)

                '+---------------------------------------+
                '           INCREMENTO HERMES
                '+---------------------------------------+

                SaveInventoryReport(_deviceName, _deviceSerial, CurrentDate, DeviceDescription, FwLine1, DeviceTag, VdLine1, VdLine2, StatusText, SerialHex, MacAdress, pIpNode, CounterB, DtInicPrinter, TicketHistory)

            Catch ex As System.Exception
                ' This runs if either the XML write or the inventory save throws; Alertas and
                ' Eventos, already assigned above, keep their values.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIpNode)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException

            ' An SnmpException from the request, or from any later call that is not inside an
            ' inner handler, is caught here. Lines already added to _reportLines or _detailLines
            ' are kept.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406582))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIpNode)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub


#End Region

End Class
