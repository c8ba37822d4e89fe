' Polls printers over SNMP and turns each reply into supply-level or inventory records. The two
' supply methods send one GET for three caller-supplied OIDs (toner text, maximum level, current
' level), compute a percentage, append a delimited line to _detailLines and persist it through
' SaveSupplyLevel. QueryDevice7 clears _reportLines and _detailLines, reads eight fixed OIDs, maps
' a status code to text, makes a web request, gathers alerts and events, then writes XML and an
' inventory report. Because QueryDevice7 clears _detailLines, lines added by the supply methods
' survive only if they run after it.
Imports System.Management
Imports System.Data.Odbc
Imports System.Net
Imports System.Environment
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.Mail
Imports Microsoft.Win32
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Classes
Imports TorneRo.Resources.Library.Debug
Imports SnmpSharpNet
Imports System.Security.Permissions
Imports Res = ResourceStrings


Partial Public Class GetData

#Region "Variáveis"

#End Region

#Region " Funções "

    ''' <summary>
    ''' Na picks the formula: False reports level divided by maximum as a percentage, True reports
    ''' 100 minus that. For example, maximum 500 and level 125 give 25 when Na is False and 75 when
    ''' it is True.
    ''' </summary>
    Private Sub PollDeviceCounters(ByVal DeviceIP As String, ByVal community As String, ByVal version As String, ByVal Model As String, ByVal Pos_IN As Integer, ByVal Pos_IS As Integer, ByVal ObjId_Toner As String, ByVal ObjId_MaxLevel As String, ByVal ObjId_Level As String, ByVal SerialNo As String, ByVal Color As String, ByVal HostName As String, ByVal Brand As String, ByVal DeviceAddress As String, ByVal DeviceOid As String, ByVal Na As Boolean)
        Try
            Dim pdu As Pdu, paramsVersion As Object
            Dim ConsumieTelho As String, Serial As String, Modelo As String, Contador_A3 As String, cor As String

            Dim comm As New OctetString(community)
            Dim param As New AgentParameters(comm)
            Dim colInt As Integer
            Modelo = Model

            ' The version text is upper-cased and trimmed before being matched against three
            ' resource strings, so surrounding spaces and letter case do not matter.
            Select Case version.ToUpper.Trim
                Case Res.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    paramsVersion = New SnmpV1Packet()
                Case Res.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    paramsVersion = New SnmpV2Packet()
                Case Res.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    paramsVersion = New SnmpV3Packet()
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(DeviceIP)
            ' Port 161, a 2000 ms timeout and one retry. The Using block closes the UDP socket
            ' once the reply is back, and all later reads use the returned packet.
            Using target As New UdpTarget(agent, 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            ' The order of these three adds matters: later code reads the reply by position, with
            ' 0 as toner text, 1 as maximum and 2 as current level.
            pdu.VbList.Add(ObjId_Toner)
            pdu.VbList.Add(ObjId_MaxLevel)
            pdu.VbList.Add(ObjId_Level)

            paramsVersion = target.Request(pdu, param)
            End Using

            ' Black, black K2 and the Na color all use Pos_IN. Every other color uses Pos_IS.
            If Color.Equals(_dh.Color_Black) Or Color.Equals(_dh.Color_Black_K2) Or Color.Equals(_dh.Color_Na) Then
                colInt = Pos_IN
            Else
                colInt = Pos_IS
            End If

            ' Set before the inner Try so the catch can still log it; it stays empty if reading
            ' index 0 fails.
            ConsumieTelho = String.Empty

            Try
                ConsumieTelho = paramsVersion.Pdu.VbList(0).Value.ToString()

                Dim OIDl As String = String.Empty
                ' Contador_A3 and OIDl remain empty but keep their positions in the delimited line
                ' and the save call.
                Contador_A3 = String.Empty
                Serial = SerialNo
                cor = Color

                Dim PercCons As Integer
                If Na.Equals(False) Then
                    ' VB's / gives a Double and CInt rounds half to even. For example, level 1 and
                    ' maximum 8 give 12.5, which is stored as 12.
                    PercCons = CInt(CInt(paramsVersion.Pdu.VbList(2).Value.ToString()) / CInt(paramsVersion.Pdu.VbList(1).Value.ToString()) * 100)
                Else
                    PercCons = CInt(100 - CInt(paramsVersion.Pdu.VbList(2).Value.ToString()) / CInt(paramsVersion.Pdu.VbList(1).Value.ToString()) * 100)
                End If

                ' Eleven fields share one separator, in this order: device name, address, model,
                ' OID, column, toner text, A3 counter, OIDl, serial, percentage and color.
                _detailLines.Add(_deviceName & Res.GetString(82438990) & DeviceAddress & Res.GetString(82438990) & Modelo & Res.GetString(82438990) & DeviceOid & Res.GetString(82438990) & colInt & Res.GetString(82438990) & ConsumieTelho & Res.GetString(82438990) & Contador_A3 & Res.GetString(82438990) & OIDl & Res.GetString(82438990) & Serial & Res.GetString(82438990) & PercCons & Res.GetString(82438990) & cor)

                ' The save runs only if the percentage and line above succeeded. Any failure in
                ' this block is logged below and the method returns normally.
                SaveSupplyLevel(_deviceName, DeviceAddress, Modelo, HostName, Brand, DeviceOid, Serial, cor, ConsumieTelho, colInt, Contador_A3, PercCons)
            Catch ex As Exception
                ' Three trace entries share a key built from host name and OID: the toner text
                ' with color, the host with OID, then the exception message.
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, Res.GetString(82438937) & ConsumieTelho & Res.GetString(82414465) & Color)
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, Res.GetString(82439418) & HostName & Res.GetString(82414465) & DeviceOid)
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, ex.Message)
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is caught here. Any other exception raised outside the inner Try
            ' propagates to the caller.
            _logger.TraceLog(Res.GetString(82408284), Res.GetString(82439368) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same request and output as PollDeviceCounters, but the percentage is always 100 minus the
    ''' level ratio, matching that method's Na = True case.
    ''' </summary>
    Private Sub PollDeviceReadings(ByVal DeviceIP As String, ByVal community As String, ByVal version As String, ByVal Model As String, ByVal Pos_IN As Integer, ByVal Pos_IS As Integer, ByVal ObjId_Toner As String, ByVal ObjId_MaxLevel As String, ByVal ObjId_Level As String, ByVal SerialNo As String, ByVal Color As String, ByVal HostName As String, ByVal Brand As String, ByVal DeviceAddress As String, ByVal DeviceOid As String)
        Try
            Dim pdu As Pdu, paramsVersion As Object
            Dim ConsumieTelho As String, Serial As String, Modelo As String, Contador_A3 As String, cor As String

            Dim comm As New OctetString(community)
            Dim param As New AgentParameters(comm)
            Dim colInt As Integer
            Modelo = Model

            Select Case version.ToUpper.Trim
                Case Res.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    paramsVersion = New SnmpV1Packet()
                Case Res.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    paramsVersion = New SnmpV2Packet()
                Case Res.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    paramsVersion = New SnmpV3Packet()
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(DeviceIP)
            Using target As New UdpTarget(agent, 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ObjId_Toner)
            pdu.VbList.Add(ObjId_MaxLevel)
            pdu.VbList.Add(ObjId_Level)

            paramsVersion = target.Request(pdu, param)
            End Using

            If Color.Equals(_dh.Color_Black) Or Color.Equals(_dh.Color_Black_K2) Or Color.Equals(_dh.Color_Na) Then
                colInt = Pos_IN
            Else
                colInt = Pos_IS
            End If

            ConsumieTelho = String.Empty

            Try
                ConsumieTelho = paramsVersion.Pdu.VbList(0).Value.ToString()

                Dim OIDl As String = String.Empty
                Contador_A3 = String.Empty
                Serial = SerialNo
                cor = Color

                Dim PercCons As Integer
                ' For example, maximum 200 and level 50 give 100 - 25 = 75.
                PercCons = CInt(100 - CInt(paramsVersion.Pdu.VbList(2).Value.ToString()) / CInt(paramsVersion.Pdu.VbList(1).Value.ToString()) * 100)

                _detailLines.Add(_deviceName & Res.GetString(82438990) & DeviceAddress & Res.GetString(82438990) & Modelo & Res.GetString(82438990) & DeviceOid & Res.GetString(82438990) & colInt & Res.GetString(82438990) & ConsumieTelho & Res.GetString(82438990) & Contador_A3 & Res.GetString(82438990) & OIDl & Res.GetString(82438990) & Serial & Res.GetString(82438990) & PercCons & Res.GetString(82438990) & cor)

                SaveSupplyLevel(_deviceName, DeviceAddress, Modelo, HostName, Brand, DeviceOid, Serial, cor, ConsumieTelho, colInt, Contador_A3, PercCons)
            Catch ex As Exception
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, Res.GetString(82438937) & ConsumieTelho & Res.GetString(82414465) & Color)
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, Res.GetString(82439418) & HostName & Res.GetString(82414465) & DeviceOid)
                _logger.TraceLog(Res.GetString(82438982) & HostName & Res.GetString(82413855) & DeviceOid, ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(Res.GetString(82408284), Res.GetString(82439368) & ex.Message)
        End Try
    End Sub

    Private Sub QueryDevice7(ByVal DeviceIP As String, ByVal community As String, ByVal version As String, ByVal Na As Boolean)
        Try
            Dim pdu As Pdu, paramsVersion As Object
            Dim statusText As String, statusCode As String
            Dim cor As String, timeStamp As String, DeviceSeria As String, DeviceMod As String
            Dim colInt As Integer

            Dim comm As New OctetString(community)
            Dim param As New AgentParameters(comm)
            Dim extraText1 As String = Res.GetString(82443000)
            Dim extraText2 As String = Res.GetString(82437233)
            ' The timestamp is taken once, so the report line, XML and inventory report all carry
            ' the same value.
            timeStamp = Format(DateTime.Now, Res.GetString(82439080))
            ' Both lists are emptied at the start of each device query, so they only hold lines
            ' for the device being queried.
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case version.ToUpper.Trim
                Case Res.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    paramsVersion = New SnmpV1Packet()
                Case Res.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    paramsVersion = New SnmpV2Packet()
                Case Res.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    paramsVersion = New SnmpV3Packet()
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(DeviceIP)
            Using target As New UdpTarget(agent, 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            ' Reply positions used later are 0 (model), 1 (color), 2 and 3 (readings), 4 (status
            ' code), 5 (column number), and 6 and 7 (hex text).
            pdu.VbList.Add(Res.GetString(82401073))
            pdu.VbList.Add(Res.GetString(82392063))
            pdu.VbList.Add(Res.GetString(82391976))
            pdu.VbList.Add(Res.GetString(82439209))
            pdu.VbList.Add(Res.GetString(82436139))
            pdu.VbList.Add(Res.GetString(82408234))
            pdu.VbList.Add(Res.GetString(82436187))
            pdu.VbList.Add(Res.GetString(82436163))

            paramsVersion = target.Request(pdu, param)
            End Using

            ' DeviceSeria comes from a fixed resource string, not from the reply.
            DeviceSeria = Res.GetString(82408263)
            DeviceMod = paramsVersion.Pdu.VbList(0).Value.ToString()
            Dim emptyText As String = String.Empty
            Dim reading3 As String = paramsVersion.Pdu.VbList(3).Value.ToString()
            Dim reading2 As String = paramsVersion.Pdu.VbList(2).Value.ToString()
            cor = paramsVersion.Pdu.VbList(1).Value.ToString()
            ' CInt throws on non-numeric text. That is not an SnmpException, so the outer catch
            ' does not handle it.
            colInt = CInt(paramsVersion.Pdu.VbList(5).Value.ToString())
            ' Three substrings are removed from the value text before HexToString. Positions 6 and
            ' 7 get identical handling.
            Dim decoded6 As String = HexToString(paramsVersion.Pdu.VbList(6).Value.ToString().Replace(Res.GetString(82396542), String.Empty).Replace(Res.GetString(82396521), String.Empty).Replace(Res.GetString(82412121), String.Empty))
            Dim decoded7 As String = HexToString(paramsVersion.Pdu.VbList(7).Value.ToString().Replace(Res.GetString(82396542), String.Empty).Replace(Res.GetString(82396521), String.Empty).Replace(Res.GetString(82412121), String.Empty))

            statusText = String.Empty
            statusCode = paramsVersion.Pdu.VbList(4).Value.ToString()

            ' Five known codes map to text. Any other code leaves statusText empty, and the
            ' inventory report still receives it.
            Select Case statusCode
                Case Res.GetString(82437027)
                    statusText = Res.GetString(82436987)
                Case Res.GetString(82437019)
                    statusText = Res.GetString(82436983)
                Case Res.GetString(82437011)
                    statusText = Res.GetString(82436965)
                Case Res.GetString(82437003)
                    statusText = Res.GetString(82436958)
                Case Res.GetString(82436995)
                    statusText = Res.GetString(82436943)
            End Select

            ' The color and column number are joined with a different separator from the one used
            ' between the other fields.
            _reportLines.Add(_deviceName & Res.GetString(82438990) & _deviceSerial & Res.GetString(82438990) & timeStamp & Res.GetString(82438990) & cor & Res.GetString(82436922) & colInt)

            Dim LineMsg() As String

            Try
                ' The response is split on carriage returns. On failure the error block is written
                ' out with GravaLogError and processing continues with the alert lookups.
                LineMsg = Web_Request(Res.GetString(82381403) & DeviceIP & Res.GetString(82408196), Res.GetString(82408674)).Split(Chr(13))
            Catch ex As Exception
                _errorLog.Add(Res.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82405043))
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & ex.Message)
                _errorLog.Add(Res.GetString(82438662))
                GravaLogError()
            End Try

            ' Two alert sources are queried; the second also receives color, device name, serial
            ' and column number.
            Alertas = GetDeviceAlerts(DeviceIP, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, community, version, cor, _deviceName, _deviceSerial, colInt)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped because both share this
                ' Try.
                WriteXMLData(DeviceIP, community, version, DeviceSeria, DeviceMod, cor, timeStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, DeviceSeria, DeviceMod, cor, emptyText, reading3, statusText, decoded7, decoded6, DeviceIP, reading2, extraText1, extraText2)
            Catch ex As Exception
                ' The error block opens and closes with the same marker string, puts a timestamp
                ' on each inner entry and is flushed by GravaLogError.
                _errorLog.Add(Res.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & ex.Message)
                _errorLog.Add(Res.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SnmpException from the request or the reply reads lands here and writes the same
            ' block layout and heading as a failed web request.
            _errorLog.Add(Res.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(DateTime.Now, Res.GetString(82439080)) & Res.GetString(82413964) & ex.Message)
            _errorLog.Add(Res.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region


End Class
