' Polls one printer over SNMP with a single Get request, reads identity, counter and status values
' from the reply by position, and turns them into report rows, a supply-level record, alert and
' event lists, XML output and an inventory record. The class-level _reportLines and _detailLines
' lists are cleared at the start, so each call replaces whatever the previous poll left in them.
' Some values come from follow-up single-value queries through QueryValueText and QueryValueInt
' when the bulk reply holds particular marker text. Failures go to _errorLog and are flushed with
' GravaLogError, and the UDP target is closed in Finally on every exit.
Imports System.Net
Imports SnmpSharpNet
Imports System.Management
Imports System.Text
Imports System.Math
Partial Public Class GetData

#Region "Variaveis"
#End Region

#Region "Coleta de Dados"
    Private Sub PollDevice98(ByVal strHost As String, ByVal strCommunity As String, ByVal nversao As String, ByVal alertafidelity As Boolean)

        ' Declared outside the Try so the Finally block can still see it and close it when
        ' construction or the request throws.
        Dim target As UdpTarget = Nothing

        Try

            Dim rs As Object


            Dim oa As New OctetString(strCommunity)
            Dim param As New AgentParameters(oa)
            Dim rede As String = ResourceStrings.GetString(82439336)
            Dim redeAux As String = ResourceStrings.GetString(82439333)
            ' r and rd are both the current time in two different formats; r goes into the report,
            ' detail and XML output, while rd goes only into SaveSupplyLevel.
            Dim r As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim rd As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared with the rest of the class, so clearing them here keeps rows
            ' from a previous device out of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so case and
            ' surrounding spaces in nversao do not matter; the packet object created here is only
            ' a placeholder, because rs is replaced by the reply from Request.
            Select Case nversao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    rs = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    rs = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    rs = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim ia As New SnmpSharpNet.IpAddress(strHost)

            ' SnmpSharpNet's UdpTarget takes address, port, timeout in milliseconds and retry
            ' count, so this uses the standard agent port 161, waits 2000 ms and retries once.
            target = New UdpTarget(ia, 161, 2000, 1)
            Dim pdu As New Pdu(PduType.Get)

            ' The order of these additions fixes the reply indexes read below: 0 is Dadostipo, 1
            ' fw_version, 2 serial_number, 3 pagesmono, 4 alertscatch, 5 status, 6 alerts, 7 EID,
            ' 8 firmwarea, 11 scanner and 12 ppage.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82386131))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))

            pdu.VbList.Add(ResourceStrings.GetString(82357710))
            pdu.VbList.Add(ResourceStrings.GetString(82357666))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))

            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))

            pdu.VbList.Add(ResourceStrings.GetString(82442369))

            pdu.VbList.Add(ResourceStrings.GetString(82346378))


            ' rs is typed Object, so the VbList accesses below are late-bound and resolved at run
            ' time against whatever packet Request returns.
            rs = target.Request(pdu, param)

            Dim Dadostipo As String = rs.VbList.Item(0).Value.ToString


            Dim model As String = ResourceStrings.GetString(82433409)
            Dim fw_version As String = rs.VbList.Item(1).Value.ToString
            Dim serial_number As String = rs.VbList.Item(2).Value.ToString
            Dim pages As String = String.Empty
            Dim pagesmono As String = rs.VbList.Item(3).Value.ToString
            ' Translates the raw value at index 3 through five fixed pairs; a value matching none
            ' of them leaves pages as an empty string.
            Select Case pagesmono
                Case ResourceStrings.GetString(82437027)
                    pages = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    pages = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    pages = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    pages = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    pages = ResourceStrings.GetString(82436943)
            End Select


            Dim alertscatch As String = rs.VbList.Item(4).Value.ToString
            Dim status As String = rs.VbList.Item(5).Value.ToString
            ' The separator text is stripped from the hex rendering before HexToString decodes it,
            ' and EID is handled the same way.
            Dim alerts As String = HexToString(rs.VbList.Item(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim EID As String = HexToString(rs.VbList.Item(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The reply text is converted implicitly to Integer; non-numeric text raises a
            ' conversion exception rather than an SnmpException, so the handler at the end does
            ' not catch it, although Finally still closes the target.
            Dim firmwarea As Integer = rs.VbList.Item(8).Value.ToString

            ' When the bulk reply holds this marker value, the text is fetched again with a
            ' separate single-value query.
            If alertscatch = ResourceStrings.GetString(82355504) Then
                alertscatch = QueryValueText(strHost, strCommunity, nversao, ResourceStrings.GetString(82357748))
            End If

            ' firmwarea can be replaced twice; the device-name check runs second, so its value
            ' wins when both conditions hold.
            If alertscatch.ToUpper.Contains(ResourceStrings.GetString(82355493)) Then
                firmwarea = QueryValueInt(strHost, strCommunity, nversao, ResourceStrings.GetString(82439498))
            End If

            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82406358)) Then
                firmwarea = QueryValueInt(strHost, strCommunity, nversao, ResourceStrings.GetString(82346456))
            End If

            ' firmwareb always comes from its own query and never from the bulk reply.
            Dim firmwareb As Integer = QueryValueInt(strHost, strCommunity, nversao, ResourceStrings.GetString(82347468))


            ' The two report rows share the same prefix and differ only in the label text before
            ' the counter, firmwarea in the first row and firmwareb in the second.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & r & ResourceStrings.GetString(82438990) & alertscatch & ResourceStrings.GetString(82436922) & firmwarea)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & r & ResourceStrings.GetString(82438990) & alertscatch & ResourceStrings.GetString(82390642) & firmwareb)

            ' Failures while parsing the scanner and ppage values or saving supply levels are
            ' logged here, and the poll then goes on to the alerts and the XML output.
            Try
                Dim scanner As String = rs.VbList.Item(11).Value.ToString
                Dim fax As String = String.Empty
                Dim extra As String = String.Empty
                Dim toner As String = _dh.Toner
                ' CInt throws on non-numeric reply text, which the inner Catch handles, so no
                ' detail row or supply record is written for this poll.
                Dim ppage As Integer = CInt(rs.VbList.Item(12).Value.ToString)
                Dim black As String = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & r & ResourceStrings.GetString(82438990) & alertscatch & ResourceStrings.GetString(82438990) & firmwarea & ResourceStrings.GetString(82438990) & scanner & ResourceStrings.GetString(82438990) & fax & ResourceStrings.GetString(82438990) & extra & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & ppage & ResourceStrings.GetString(82438990) & black)
                SaveSupplyLevel(_deviceName, _deviceSerial, rd, Dadostipo, model, alertscatch, _dh.Toner, _dh.Color_Black, scanner, firmwarea, _dh.Spl_Serial_Doc, ppage)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strHost)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both lists are refreshed whether or not the supply block above succeeded; the event
            ' query also receives the firmwarea value after any overrides.
            Alertas = GetDeviceAlerts(strHost, strCommunity, nversao)
            Eventos = _deviceEvents.GetDeviceAlerts(strHost, strCommunity, nversao, alertscatch, _deviceName, _deviceSerial, firmwarea)

            ' The XML is written first, so if it throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(strHost, strCommunity, nversao, model, Dadostipo, alertscatch, r)
                SaveInventoryReport(_deviceName, _deviceSerial, r, model, Dadostipo, alertscatch, status, serial_number, pages, alerts, EID, strHost, fw_version, rede, redeAux)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpException

            ' Only SNMP-library failures, such as a request that gets no reply, land here, and
            ' none of the later steps run for that poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strHost)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        Finally
            ' Releases the UDP socket whether the poll succeeded, failed inside the SNMP library,
            ' or threw some other exception upward.
            If target IsNot Nothing Then target.Close()

        End Try

    End Sub
#End Region

End Class
