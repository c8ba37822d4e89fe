' Polls one networked printer over SNMP with a single multi-value Get request, then turns the
' answers into counter report lines, a supply-detail line and inventory records. QueryDevice10
' fills the class-level _reportLines and _detailLines, which it clears first, and passes the
' parsed values on to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Alerts and events
' come from GetDeviceAlerts and _deviceEvents, which make further queries to the same device. Each
' later stage has its own handler that appends a framed entry to _errorLog and calls
' GravaLogError, so a failure in one stage does not stop the stages after it.
#Region " Imports "

Imports System.Management
Imports System.Data
Imports System.Data.SqlClient
Imports SnmpSharpNet

#End Region ' Imports

Partial Public Class GetData

#Region " Atributos "


#End Region ' Atributos

#Region "Métodos Privados"

    ''' <summary>
    ''' ip and community address the device, and version picks the SNMP packet type. Only
    ''' SnmpException is caught by the outer handler, so any other exception raised outside the
    ''' inner Try blocks propagates to the caller.
    ''' </summary>
    Private Sub QueryDevice10(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal be As Boolean)
        Try
            Dim strName, strDate, strModelo, strError, strVersion As String
            Dim intPaginas, intFuser, intVT As Integer

            Dim objResponse As Object
            Dim objPdu As SnmpSharpNet.Pdu

            Dim Serie, strStatus, strAlerta, strErro As String
            Dim strToner As String
            Dim strCor As String
            Dim ag2 As String
            Dim oid As String

            ' The community string is wrapped once here and reused for the main request; the
            ' helper queries further down receive the raw community text instead.
            Dim communityOctet As New SnmpSharpNet.OctetString(community)
            Dim aparam As New SnmpSharpNet.AgentParameters(communityOctet)

            ' These two resource values are read once and only passed through to
            ' SaveInventoryReport at the end.
            Dim ciphper As String = ResourceStrings.GetString(82439336)
            Dim seckey As String = ResourceStrings.GetString(82437233)

            ' The timestamps are taken once at the start, so every report line, the detail line
            ' and the XML from one run share the same value. ms is used for report lines and XML,
            ' and mh only for SaveSupplyLevel.
            Dim ms As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim mh As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared across calls, so lines from a previous device are
            ' dropped here and must be consumed before the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed first, so surrounding spaces and letter
            ' case in version do not affect the match.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    objResponse = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    objResponse = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    objResponse = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim x As New SnmpSharpNet.IpAddress(ip)
            ' The target uses UDP port 161 with a 2000 ms timeout and one retry, so an unreachable
            ' device fails after roughly two attempts.
            Dim target As New SnmpSharpNet.UdpTarget(x, 161, 2000, 1)

            objPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The response bindings are read back by position, 0 through 14, in exactly this
            ' order. Inserting, removing or reordering an entry here shifts every index read
            ' below.
            objPdu.VbList().Add(ResourceStrings.GetString(82412720))
            objPdu.VbList().Add(ResourceStrings.GetString(82347510))
            objPdu.VbList().Add(ResourceStrings.GetString(82439209))
            objPdu.VbList().Add(ResourceStrings.GetString(82436139))
            objPdu.VbList().Add(ResourceStrings.GetString(82346057))
            objPdu.VbList().Add(ResourceStrings.GetString(82346028))
            objPdu.VbList().Add(ResourceStrings.GetString(82397990))
            objPdu.VbList().Add(ResourceStrings.GetString(82398015))
            objPdu.VbList().Add(ResourceStrings.GetString(82439184))
            objPdu.VbList().Add(ResourceStrings.GetString(82352558))
            objPdu.VbList().Add(ResourceStrings.GetString(82353327))
            objPdu.VbList().Add(ResourceStrings.GetString(82347246))
            objPdu.VbList().Add(ResourceStrings.GetString(82346611))
            objPdu.VbList().Add(ResourceStrings.GetString(82439468))
            objPdu.VbList().Add(ResourceStrings.GetString(82439906))


            Try
                ' The socket is closed in Finally even when the request times out or fails, and
                ' that SnmpException then reaches the outer handler.
                objResponse = target.Request(objPdu, aparam)
            Finally
                target.Close()
            End Try

            strName = objResponse.Pdu.VbList(0).Value.ToString()
            ' strDate is a fixed resource value and is not read from the device.
            strDate = ResourceStrings.GetString(82433409)
            strVersion = objResponse.Pdu.VbList(1).Value.ToString()
            oid = objResponse.Pdu.VbList(2).Value.ToString()

            strStatus = String.Empty
            Dim erroN As String

            erroN = objResponse.Pdu.VbList(3).Value.ToString()

            ' The status code from binding 3 is matched against five known values. If none match,
            ' strStatus keeps the empty string set above.
            If (erroN = ResourceStrings.GetString(82437027)) Then

                strStatus = ResourceStrings.GetString(82436987)

            ElseIf (erroN = ResourceStrings.GetString(82437019)) Then

                strStatus = ResourceStrings.GetString(82436983)

            ElseIf (erroN = ResourceStrings.GetString(82437011)) Then

                strStatus = ResourceStrings.GetString(82436965)

            ElseIf (erroN = ResourceStrings.GetString(82437003)) Then

                strStatus = ResourceStrings.GetString(82436958)

            ElseIf (erroN = ResourceStrings.GetString(82436995)) Then

                strStatus = ResourceStrings.GetString(82436943)

            End If

            strModelo = objResponse.Pdu.VbList(4).Value.ToString()
            ag2 = objResponse.Pdu.VbList(5).Value.ToString()

            ' Every occurrence of a resource string is removed from the raw value text before
            ' HexToString decodes it. The same treatment is applied to binding 7.
            Serie = HexToString(objResponse.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            strErro = HexToString(objResponse.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The binding text is converted to Integer implicitly. This sits outside the inner
            ' handlers, so a non-numeric value is not caught by the SnmpException handler.
            intPaginas = objResponse.Pdu.VbList(8).Value.ToString()

            ' Each report line is device name, serial, timestamp and model joined by one
            ' separator, then a label resource string and the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82436922) & intPaginas)

            ' Bindings 9 to 12 and the summed extra query each add one line. The first failure
            ' skips the remaining lines, but lines already added stay in _reportLines.
            Try
                intVT = objResponse.Pdu.VbList(9).Value.ToString()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437526) & intVT)

                intVT = objResponse.Pdu.VbList(10).Value.ToString()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437538) & intVT)

                intVT = objResponse.Pdu.VbList(11).Value.ToString()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82380239) & intVT)

                intVT = objResponse.Pdu.VbList(12).Value.ToString()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82390642) & intVT)

                ' Two separate single-value queries go to the same device, and their results are
                ' added. For example, 120 and 35 give a reported 155.
                intVT = QueryValueInt(ip, community, version, ResourceStrings.GetString(82347338)) + QueryValueInt(ip, community, version, ResourceStrings.GetString(82353514))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437485) & intVT)


            Catch ex As Exception
                ' Every handler writes the same frame: a separator, a timestamped stage message,
                ' the ip, the exception message and a closing separator, and then calls
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353476))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            ' This block runs even if the counter block failed, because intPaginas was already set
            ' before it.
            Try

                strAlerta = objResponse.Pdu.VbList(13).Value.ToString()
                strError = String.Empty
                Dim discos As String = String.Empty
                ' Toner and colour come from _dh rather than from the device. strError and discos
                ' stay empty in the detail line.
                strToner = _dh.Toner
                intFuser = objResponse.Pdu.VbList(14).Value.ToString()
                strCor = _dh.Color_Black

                ' The detail line uses the same separator as the report lines, with fields in the
                ' same order as the SaveSupplyLevel arguments that follow.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ms & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82438990) & intPaginas & ResourceStrings.GetString(82438990) & strAlerta & ResourceStrings.GetString(82438990) & strError & ResourceStrings.GetString(82438990) & discos & ResourceStrings.GetString(82438990) & strToner & ResourceStrings.GetString(82438990) & intFuser & ResourceStrings.GetString(82438990) & strCor)
                SaveSupplyLevel(_deviceName, _deviceSerial, mh, strName, strDate, strModelo, strToner, strCor, strAlerta, intPaginas, strError, intFuser)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353899))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both calls query the device again and run regardless of whether the earlier blocks
            ' failed. They are not wrapped in an inner handler, so only an SnmpException from them
            ' is caught.
            Me.Alertas = GetDeviceAlerts(ip, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ip, community, version, strModelo, _deviceName, _deviceSerial, intPaginas)

            ' The XML write and the device save share one handler, so a failure in WriteXMLData
            ' also skips SaveInventoryReport.
            Try
                WriteXMLData(ip, community, version, strDate, strName, strModelo, ms)
                SaveInventoryReport(_deviceName, _deviceSerial, ms, strDate, strName, strModelo, ag2, oid, strStatus, Serie, strErro, ip, strVersion, ciphper, seckey)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353827))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region ' Métodos Privados

End Class
