' Polls one printer over SNMP and turns the answer into semicolon-separated report and
' supply-detail lines, then passes the same values to the class's supply, alert, event, XML and
' inventory routines. The sub clears the shared _reportLines and _detailLines, sends a single Get
' request, and reads the returned variable bindings by position. Failures are written to _errorLog
' and flushed through GravaLogError in three separate places: supply parsing, XML and inventory
' writing, and any SnmpException raised by the whole poll.
Imports System.Text
Imports TorneRo.Resources.Library.I18n
Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Net
Imports System.Runtime.InteropServices
Imports SnmpSharpNet
Imports System.Management
Imports System.Xml


Partial Public Class GetData

#Region "Variaveis"

#End Region

#Region "SLC"

    ''' <summary>
    ''' CONFIG0 is the device address, CONFIG1 the community string and CONFIG2 the SNMP version
    ''' text, which is compared case-insensitively after trimming.
    ''' </summary>
    Private Sub PollDevice64(ByVal CONFIG0 As String, _
                                 ByVal CONFIG1 As String, _
                                 ByVal CONFIG2 As String, _
                                 ByVal CONFIG3 As Boolean)

        Try

            Dim result As Object
            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form.
            Dim privacy As OctetString = New OctetString(CONFIG1)
            Dim param As AgentParameters = New AgentParameters(privacy)
            ' cOIDQueue and cOIDSerial are not added to the request. They are only passed on as
            ' text to SaveInventoryReport.
            Dim cOIDQueue As String = "1.3.6.1.4.1.490.1.1.1.1.5.3.1.1.1.3.4"

            Dim cOIDSerial As String = "1.3.6.1.4.1.490.1.1.1.1.8.3.1.2.1.1"

            Dim cMarker As String
            Dim cSource As String
            Dim cDeviceInfo As String
            Dim cSTATUSTXT As String
            Dim Var_Impressora As Integer

            Dim cModel As String
            ' The minute-precision stamp goes into the report, detail and XML lines. The stamp
            ' with seconds is used only for SaveSupplyLevel.
            Dim cDatetoday As String = Format(Date.Now, "dd/MM/yyyy HH:mm")
            Dim cDateHourtoday As String = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")

            ' Both lists are cleared first so that lines from an earlier poll are not mixed into
            ' this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Only param.Version matters here, because result is replaced by the return value of
            ' target.Request. An unrecognised version leaves param.Version as it was constructed.
            Select Case CONFIG2.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case "V2C"
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
                Case Else
            End Select

            Dim ipadd As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(CONFIG0)

            ' The target uses port 161, a 2000 ms timeout and 1 retry.
            Dim target As UdpTarget = New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these Add calls decides which VbList index each value is read from
            ' later.
            Dim pdu As Pdu = New Pdu(PduType.Get)
            pdu.VbList.Add("1.3.6.1.2.1.2.2.1.2")
            pdu.VbList.Add("1.3.6.1.4.1.490.1.1.1.1.1.4.3.2.1.1.1.2.1")
            pdu.VbList.Add("1.3.6.1.4.1.490.1.1.1.1.1.7.3.1.1.1.1.2.1")
            pdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")

            Try
                result = target.Request(pdu, param)
            Finally
                ' The Finally block closes the UDP socket even when Request throws, for example on
                ' a timeout.
                target.Close()
            End Try

            Dim a_teste As String
            a_teste = "b"

            ' The model is the second ';'-separated field of the first value. A value without ';'
            ' throws IndexOutOfRangeException, which the SnmpException handler does not catch.
            Dim cVARS As String() = result.VbList(0).Value.ToString().Split(New Char() {";"c})

            cSource = ResourceStrings.GetString(82421757)
            cModel = cVARS(1)
            Dim cQueue As String = result.VbList(3).Value.ToString
            Dim cTONERStatus As String = result.VbList(2).Value.ToString
            cDeviceInfo = result.VbList(1).Value.ToString
            ' A non-numeric value here throws InvalidCastException, which also escapes this sub.
            Var_Impressora = CInt(result.VbList(5).Value.ToString)

            cSTATUSTXT = String.Empty

            cMarker = result.VbList(4).Value.ToString

            ' The marker value is mapped to a status text. If no case matches, cSTATUSTXT stays
            ' empty.
            Select Case cMarker
                Case ResourceStrings.GetString(82437027)
                    cSTATUSTXT = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    cSTATUSTXT = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    cSTATUSTXT = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    cSTATUSTXT = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    cSTATUSTXT = ResourceStrings.GetString(82436943)
            End Select


            ' The resource string is placed between the device info and the printer number.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & cDatetoday & ";" & cDeviceInfo & ResourceStrings.GetString(82436922) & Var_Impressora)


            ' Any parse or division failure in this block is logged, and the sub then continues on
            ' to alerts and XML.
            Try

                Dim cFields As String() = result.VbList(6).Value.ToString.Replace("String: ", "").Split(New Char() {"@"c})
                Dim varFULL As String = cFields(0).Trim
                Dim varSIGLA As String = cFields(1).Trim

                Dim varTONERMAX As Integer = CInt(result.VbList(7).Value.ToString)
                Dim varQueue As Integer = CInt(result.VbList(8).Value.ToString)

                Dim cFINGER As String = String.Empty


                ' The percentage uses floating division, and CInt rounds half to even: 3 of 8
                ' gives 37.5, which becomes 38. A maximum of 0 gives Infinity or NaN, so CInt
                ' throws OverflowException and the handler below catches it.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & cDatetoday & ";" & cDeviceInfo & ";" & Var_Impressora & ";" & varFULL & ";" & varSIGLA & ";" & cFINGER & ";" & _dh.Toner & ";" & CInt(varQueue / varTONERMAX * 100) & ResourceStrings.GetString(82436911))

                ' The toner level is saved only when the reading is positive. The detail line
                ' above is written regardless.
                If varQueue > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, cDateHourtoday, cSource, a_teste, cDeviceInfo, _dh.Toner, _dh.Color_Black, varFULL, Var_Impressora, varSIGLA, CInt(varQueue / varTONERMAX * 100))
                End If

                Dim cFuserInfo As String = result.VbList(9).Value.ToString
                Dim varFUSERMAX As Integer = CInt(result.VbList(10).Value.ToString)
                Dim varFUSER As Integer = CInt(result.VbList(11).Value.ToString)

                ' The two empty fields keep the fuser line's columns aligned with the toner line,
                ' whose sigla and cFINGER fields sit in those positions. If fuser parsing fails,
                ' only the toner line remains.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & cDatetoday & ";" & cDeviceInfo & ";" & Var_Impressora & ";" & cFuserInfo & ";" & ";" & ";" & _dh.Fuser & ";" _
                 & CInt(varFUSER / varFUSERMAX * 100) & ";")

                ' The fuser level is saved without any check that it is positive, unlike the toner
                ' level.
                SaveSupplyLevel(_deviceName, _deviceSerial, cDateHourtoday, cSource, a_teste, cDeviceInfo, _dh.Fuser, _dh.Color_Na, cFuserInfo, Var_Impressora, String.Empty, CInt(varFUSER / varFUSERMAX * 100))


            Catch ex As Exception

                _errorLog.Add("---------------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & cSource & ResourceStrings.GetString(82414481) & CONFIG0)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("---------------------------------------")

                Call GravaLogError()

            End Try


            ' Alerts and events are fetched even when supply parsing failed. cDeviceInfo,
            ' _deviceName, _deviceSerial and Var_Impressora come from the earlier parse.
            Alertas = GetDeviceAlerts(CONFIG0, CONFIG1, CONFIG2)
            Eventos = _deviceEvents.GetDeviceAlerts(CONFIG0, CONFIG1, CONFIG2, cDeviceInfo, _deviceName, _deviceSerial, Var_Impressora)


            '***
            '*** Grava XML
            '***

            Try

                ' The XML write and the inventory report share one handler, so a failure in
                ' WriteXMLData skips SaveInventoryReport.
                WriteXMLData(CONFIG0, CONFIG1, CONFIG2, a_teste, cSource, cDeviceInfo, cDatetoday)

                SaveInventoryReport(_deviceName, _deviceSerial, cDatetoday, a_teste, cSource, cDeviceInfo, cModel, cQueue, _
                cSTATUSTXT, String.Empty, String.Empty, CONFIG0, cTONERStatus, cOIDQueue, cOIDSerial)

            Catch ex As Exception

                _errorLog.Add("---------------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & " - XML: Arquivo nao aberto")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & CONFIG0)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("---------------------------------------")

                Call GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler covers SnmpSharpNet errors from anywhere in the sub, most commonly a
            ' request timeout.
            _errorLog.Add("---------------------------------------")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & " - SNMP Exception: Timeout na consulta")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & CONFIG0)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add("---------------------------------------")


            Call GravaLogError()

        End Try

    End Sub

#End Region

End Class
