' Polls one printer over SNMP and its embedded web pages, turning the answers into report lines,
' detail lines and saved supply levels. A single GET request asks for eighteen object identifiers,
' and later code reads the reply strictly by position, so the order of the VbList additions is the
' contract between request and parsing. Page counters go to _reportLines, toner and fuser
' percentages go to _detailLines and SaveSupplyLevel, and then alerts, events, XML output and the
' inventory report follow. Each later stage has its own catch that writes a framed entry to
' _errorLog and calls GravaLogError, so a failure there does not stop the stages after it.
Imports System
Imports System.IO.Ports
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Mail
Imports System.Threading
Imports System.Timers
Imports System.Data.OleDb
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Text
Imports System.Text.Encoding
Imports System.ServiceProcess
Imports System.Collections
Imports System.IO.Path
Imports Microsoft.VisualBasic
Imports System.Net.NetworkInformation
Imports SnmpSharpNet
Imports System.Threading.Thread
Imports System.Net.Sockets
Imports TorneRo.Resources
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class GetData

#Region "Variaveis"

#End Region

    ''' <summary>
    ''' Identifica is the device address used both as the SNMP target and inside the web request
    ''' URLs. Community becomes the SNMP community string, and SNMPType selects the protocol
    ''' version.
    ''' </summary>
    Private Sub PollDevice58(ByVal Identifica As String, ByVal Community As String, ByVal SNMPType As String, ByVal SetAutoDiscovery As Boolean)
        Try
            Dim response As Pdu
            Dim response2 As Object
            Dim Serial_NO As String
            Dim stamp As String
            Dim Contador As Integer
            Dim Tipo_Status As String
            Dim Descricao As String
            Dim Status_Code As String
            Dim agentparam As AgentParameters
            Dim ind As String
            Dim Toner_Level_K As Integer
            Dim stampDb As String
            Dim entry2() As String
            Dim cmd() As String
            Dim Toner_Nome_K As String
            Dim Toner_Info_K As String
            Dim Toner_Maximo_K As Integer
            Dim Fuser_Nome As String
            Dim Fuser_Maximo As Integer
            Dim Fuser_Level As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form.
            Dim param As New OctetString(Community)

            ' Construindo os parametros agentes
            agentparam = New AgentParameters(param)
            ' Both values are only passed through unchanged to SaveInventoryReport at the end.
            Dim Parametro1 As String = ResourceStrings.GetString(82439336)
            Dim Parametro2 As String = ResourceStrings.GetString(82439333)
            ' Two timestamps are taken from separate reads of the clock. stamp goes into report,
            ' detail and XML lines, and stampDb goes to SaveSupplyLevel.
            stamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            stampDb = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Zerando a coleção de buffers
            Me._reportLines.Clear()
            ' Both buffers are cleared first so they hold only this poll's lines. The code that
            ' later consumes them would otherwise see lines left over from an earlier device.
            Me._detailLines.Clear()

            ' Definição de versão SNMP a ser utilizada na consulta
            Select Case SNMPType.ToUpper().Trim()
                ' Versao SNMPv1
                Case ResourceStrings.GetString(82414588)
                    ' The packet objects created in this Select are replaced by the result of
                    ' target.Request, so the Select matters only for the Version it sets. A
                    ' version string that matches no case leaves the AgentParameters default in
                    ' place.
                    agentparam.Version = SnmpVersion.Ver1
                    response2 = New SnmpV1Packet()
                ' Versao SNMPv2
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    response2 = New SnmpV2Packet()
                ' Versao SNMPv3
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    response2 = New SnmpV3Packet()
            End Select

            ' The address is converted to a System.Net.IPAddress for UdpTarget, which sends to
            ' port 161 with a 2000 ms timeout and one retry.
            Dim agent As New SnmpSharpNet.IpAddress(Identifica)
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)
            ' The positions of these eighteen variables are fixed: index 0 is split on ';', 1 is
            ' the serial, 2 and 3 are info fields, 4 is the status code, 5 is the page counter, 6
            ' to 8 are toner name, maximum and level, and 9 to 11 are fuser name, maximum and
            ' level. Reordering these lines shifts every index read below.
            response = New Pdu(PduType.Get)
            response.VbList.Add(ResourceStrings.GetString(82401073))
            response.VbList.Add(ResourceStrings.GetString(82392063))
            response.VbList.Add(ResourceStrings.GetString(82391976))
            response.VbList.Add(ResourceStrings.GetString(82439209))
            response.VbList.Add(ResourceStrings.GetString(82436139))
            response.VbList.Add(ResourceStrings.GetString(82439184))
            response.VbList.Add(ResourceStrings.GetString(82439468))
            response.VbList.Add(ResourceStrings.GetString(82439425))
            response.VbList.Add(ResourceStrings.GetString(82439906))
            response.VbList.Add(ResourceStrings.GetString(82439879))
            response.VbList.Add(ResourceStrings.GetString(82439832))
            response.VbList.Add(ResourceStrings.GetString(82439805))
            response.VbList.Add(ResourceStrings.GetString(82439774))
            response.VbList.Add(ResourceStrings.GetString(82439731))
            response.VbList.Add(ResourceStrings.GetString(82439700))
            response.VbList.Add(ResourceStrings.GetString(82398913))
            response.VbList.Add(ResourceStrings.GetString(82402605))
            response.VbList.Add(ResourceStrings.GetString(82398855))

            Try
                ' response2 is declared as Object, so every .Pdu.VbList access below is
                ' late-bound. The Finally releases the UDP socket even when Request throws.
                response2 = target.Request(response, agentparam)
            Finally
                target.Close()
            End Try

            ' E finalmente recebemos a resposta ! Ou dá timeout e entra no catch
            ind = ResourceStrings.GetString(82402837)

            ' The first value must contain at least one ';', because entry2(1) is read
            ' unconditionally.
            entry2 = response2.Pdu.VbList(0).Value.ToString().Split(";"c)
            Descricao = entry2(0)
            Dim Info_1 As String = entry2(1)
            Dim Info_3 As String = response2.Pdu.VbList(3).Value.ToString()
            Dim Info_2 As String = response2.Pdu.VbList(2).Value.ToString()
            Serial_NO = response2.Pdu.VbList(1).Value.ToString()
            ' Only SnmpException is handled by the outer catch. A parse failure here, such as a
            ' non-numeric counter or a first value without ';', leaves the method and goes to the
            ' caller.
            Contador = CInt(response2.Pdu.VbList(5).Value.ToString())
            Tipo_Status = String.Empty
            Status_Code = response2.Pdu.VbList(4).Value.ToString()

            ' A status code that matches no case leaves Tipo_Status empty, and it is passed to
            ' SaveInventoryReport that way.
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Tipo_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Tipo_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Tipo_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Tipo_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Tipo_Status = ResourceStrings.GetString(82436943)
            End Select

            ' This first report line carries the SNMP page counter and is always added once the
            ' reply is parsed, before any web data is fetched.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82381431) & CStr(Contador))

            Try
                ' Each web reply is split on carriage returns, and element 1, the second line,
                ' holds the number that is parsed below. The fifth request is made, but its result
                ' is discarded.
                Dim webData1() As String = Web_Request(ResourceStrings.GetString(82381403) & Identifica & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404391)).ToString().Split(ControlChars.Cr)
                Dim webData2() As String = Web_Request(ResourceStrings.GetString(82381403) & Identifica & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString().Split(ControlChars.Cr)
                Dim webData3() As String = Web_Request(ResourceStrings.GetString(82381403) & Identifica & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString().Split(ControlChars.Cr)
                Dim webData4() As String = Web_Request(ResourceStrings.GetString(82381403) & Identifica & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(ControlChars.Cr)
                Web_Request(ResourceStrings.GetString(82381403) & Identifica & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404900)).ToString().Split(ControlChars.Cr)

                Try
                    ' Each value has its own Try so that a missing second line or non-numeric text
                    ' skips only that report line. The failure is silent and is not logged.
                    Dim valor1 As Integer = CInt(webData1(1).Trim())
                    ' Report lines from the web pages are skipped when the device name equals this
                    ' one resource value. The SNMP counter line above is still added.
                    If Not Me._deviceName.Equals(ResourceStrings.GetString(82405361)) Then
                        Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82436922) & CStr(valor1))
                    End If
                Catch ex As Exception
                End Try

                Try
                    Dim valor2 As Integer = CInt(webData2(1).Trim())
                    If Not Me._deviceName.Equals(ResourceStrings.GetString(82405361)) Then
                        Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82437526) & CStr(valor2))
                    End If
                Catch ex As Exception
                End Try

                Try
                    Dim valor3 As Integer = CInt(webData3(1).Trim())
                    If Not Me._deviceName.Equals(ResourceStrings.GetString(82405361)) Then
                        Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82437499) & CStr(valor3))
                    End If
                Catch ex As Exception
                End Try

                Try
                    Dim valor4 As Integer = CInt(webData4(1).Trim())
                    If Not Me._deviceName.Equals(ResourceStrings.GetString(82405361)) Then
                        Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82406371) & CStr(valor4))
                    End If
                Catch ex As Exception
                End Try

            Catch ex As Exception
                ' This catch is reached only when a Web_Request call itself throws. All four web
                ' values are then lost, because the requests run before any parsing.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405359))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Identifica)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()
            End Try

            Try
                ' After the replacement, the value must split on '@' into at least two parts, a
                ' name and an info text. Otherwise cmd(1) throws and all toner and fuser output is
                ' skipped.
                cmd = response2.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                Toner_Nome_K = cmd(0).Trim()
                Toner_Info_K = cmd(1).Trim()
                Toner_Maximo_K = CInt(response2.Pdu.VbList(7).Value.ToString())
                Toner_Level_K = CInt(response2.Pdu.VbList(8).Value.ToString())
                Dim Toner_Extra_K As String = String.Empty

                ' The percentage uses VB floating-point division followed by CInt, which rounds
                ' half to even. For example, a level of 1 with a maximum of 8 gives 12.5 and is
                ' stored as 12, and a level of 150 with a maximum of 300 gives 50. A zero maximum
                ' yields Infinity or NaN, CInt then throws, and control jumps to the catch below.
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82438990) & CStr(Contador) & ResourceStrings.GetString(82438990) & Toner_Nome_K & ResourceStrings.GetString(82438990) & Toner_Info_K & ResourceStrings.GetString(82438990) & Toner_Extra_K & ResourceStrings.GetString(82438990) & Me._dh.Toner & ResourceStrings.GetString(82438990) & CStr(CInt(Toner_Level_K / Toner_Maximo_K * 100)) & ResourceStrings.GetString(82436911))

                ' The toner level is saved only when it is positive. A zero or negative reading
                ' still produces the detail line above but no stored level.
                If Toner_Level_K > 0 Then
                    SaveSupplyLevel(Me._deviceName, Me._deviceSerial, stampDb, Descricao, ind, Serial_NO, Me._dh.Toner, Me._dh.Color_Black, Toner_Nome_K, Contador, Toner_Info_K, CInt(Toner_Level_K / Toner_Maximo_K * 100))
                End If

                ' The fuser is read only after the toner line succeeds. Any toner failure also
                ' skips the fuser.
                Fuser_Nome = response2.Pdu.VbList(9).Value.ToString()
                Fuser_Maximo = CInt(response2.Pdu.VbList(10).Value.ToString())
                Fuser_Level = CInt(response2.Pdu.VbList(11).Value.ToString())

                ' The two consecutive empty fields stand where the toner line has its info and
                ' extra text, so both detail lines keep the same column count.
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & stamp & ResourceStrings.GetString(82438990) & Serial_NO & ResourceStrings.GetString(82438990) & CStr(Contador) & ResourceStrings.GetString(82438990) & Fuser_Nome & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & Me._dh.Fuser & ResourceStrings.GetString(82438990) & CStr(CInt(Fuser_Level / Fuser_Maximo * 100)) & ResourceStrings.GetString(82438990))

                ' Unlike the toner level, the fuser level is saved unconditionally. It uses the
                ' n/a color and an empty info string.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, stampDb, Descricao, ind, Serial_NO, Me._dh.Fuser, Me._dh.Color_Na, Fuser_Nome, Contador, String.Empty, CInt(Fuser_Level / Fuser_Maximo * 100))

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Descricao & ResourceStrings.GetString(82414481) & Identifica)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()
            End Try

            ' Both calls store their results on the class and sit outside any inner Try. Their
            ' exceptions are handled only if they are SnmpException.
            Alertas = GetDeviceAlerts(Identifica, Community, SNMPType)
            Eventos = Me._deviceEvents.GetDeviceAlerts(Identifica, Community, SNMPType, Serial_NO, Me._deviceName, Me._deviceSerial, Contador)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped and the failure is
                ' logged once.
                WriteXMLData(Identifica, Community, SNMPType, ind, Descricao, Serial_NO, stamp)
                ' SaveInventoryReport takes the status text, the serial and info values from the
                ' SNMP reply, the device address and the two pass-through parameters.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, stamp, ind, Descricao, Serial_NO, Info_1, Info_3, Tipo_Status, String.Empty, String.Empty, Identifica, Info_2, Parametro1, Parametro2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Identifica)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP failure path, including a request timeout, logs the same framed message
            ' pattern as the web-data failure, then flushes the log through GravaLogError. Nothing
            ' is added to the buffers after this point.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405359))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Identifica)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            Call GravaLogError()
        End Try
    End Sub

End Class
