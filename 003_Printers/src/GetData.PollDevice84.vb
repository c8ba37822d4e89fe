' Polls one printer over SNMP and its web status pages, turning the readings into report and
' detail lines and saved records. A single SNMP Get fetches thirteen values that are then read by
' position. Two HTTP pages add cover, printer and supplies status. Separate inner Try blocks cover
' the web status, the counter/supply step and the XML/inventory step, so a failure in one is
' logged while the later steps still run. The lines go into the shared lists _reportLines and
' _detailLines, and the UDP target is closed in Finally.
Option Explicit On
Imports System.Text
Imports System.Net
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' Reads the instance fields _deviceName, _deviceSerial and _dh without setting them, and
    ''' clears and refills _reportLines and _detailLines on each call.
    ''' </summary>
    Private Sub PollDevice84( _
ByVal hostAddress As String, _
ByVal communityName As String, _
ByVal snmpVersion As String, _
ByVal flag As Boolean)

        ' Declared outside the Try so Finally can close it; it stays Nothing if anything fails
        ' before the target is built.
        Dim target As SnmpSharpNet.UdpTarget = Nothing

        Try

            ' Typed Object, so VbList and its items below are reached by late binding; the packet
            ' built in the version switch is replaced by the response from Request.
            Dim result As Object
            Dim pdu As SnmpSharpNet.Pdu
            Dim modelo As String
            Dim fecharemota As String
            Dim alertaBlack As String
            Dim family As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim statusWord As Integer
            Dim oid As String
            Dim contadorBN As String
            Dim versionText As String
            Dim nModelC As Integer
            Dim da As String()
            Dim deviceCounter As String


            Dim community As New SnmpSharpNet.OctetString(communityName)


            'creating new agent parameters
            agentParams = New SnmpSharpNet.AgentParameters(community)


            Dim hw As String = ResourceStrings.GetString(82443000)
            Dim fw As String = ResourceStrings.GetString(82437233)
            ' Both timestamps come from the same clock with different format strings; fecharemota
            ' feeds the report, detail, XML and inventory output, while fechalocal goes only to
            ' SaveSupplyLevel.
            fecharemota = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fechalocal As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing first keeps lines from an earlier poll out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The input is upper-cased and trimmed before it is compared with the three resource
            ' strings; if none matches, no branch runs and the version is not set here.
            versionText = snmpVersion.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    'v1
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    'Pdu class used for normal operations
                    result = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    'v2
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    'Pdu class used for normal operations
                    result = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    'v3
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    'Pdu class used for normal operations
                    result = New SnmpSharpNet.SnmpV3Packet()

            End Select

            Dim agent As New SnmpSharpNet.IpAddress(hostAddress)

            ' Standard SNMP port 161, a 2000 ms timeout and one retry.
            target = New SnmpSharpNet.UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)


            ' One Get carries all thirteen variables in a single round trip; the order of the Add
            ' calls fixes the indexes 0 to 12 read below, so reordering them shifts every reading.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82386131))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))

            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))

            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))

            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))

            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))

            pdu.VbList.Add(ResourceStrings.GetString(82346378))

            result = target.Request(pdu, agentParams)

            ' Index 0 is kept as text and passed on to SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            oid = result.VbList.Item(0).Value.ToString

            ' A fixed resource string, not a device reading.
            contadorBN = ResourceStrings.GetString(82433409)
            Dim tonerBlackC As String = result.VbList.Item(1).Value.ToString
            Dim tonerCyanC As String = result.VbList.Item(2).Value.ToString
            alertaBlack = String.Empty
            family = result.VbList.Item(3).Value.ToString
            ' Maps the family value to an alert text; an unmatched family leaves alertaBlack
            ' empty.
            Select Case family
                Case ResourceStrings.GetString(82437027)
                    alertaBlack = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    alertaBlack = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    alertaBlack = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    alertaBlack = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    alertaBlack = ResourceStrings.GetString(82436943)
            End Select
            modelo = result.VbList.Item(4).Value.ToString

            Dim serialNumber As String = result.VbList.Item(5).Value.ToString


            ' A resource substring is removed from the raw value before HexToString converts it;
            ' the PCL name below is handled the same way.
            Dim firmware As String = HexToString(result.VbList.Item(6).Value.ToString.Replace( _
                ResourceStrings.GetString(82412121), String.Empty))

            Dim nombreEquipoPCL As String = HexToString(result.VbList.Item(7).Value.ToString.Replace( _
                ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on non-numeric text, and that exception is not an SnmpException, so it
            ' leaves this method after Finally runs.
            statusWord = CInt(result.VbList.Item(8).Value.ToString)

            Dim trayStatus As Integer = CInt(result.VbList.Item(9).Value.ToString)
            Dim paperJamStatus As Integer = CInt(result.VbList.Item(10).Value.ToString)

            ' Each report line joins name, serial, remote timestamp and model with the same
            ' separator resource, then adds a label resource and a numeric value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecharemota & ResourceStrings.GetString(82438990) _
                   & modelo & ResourceStrings.GetString(82436922) & CStr(statusWord))

            Try

                ' Fetches a page built from the host address, calls a member named by a resource
                ' string with a carriage return argument, and casts the result to a string array
                ' read by position.
                da = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), _
                    ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())


                ' A missing index or non-numeric entry jumps to the Catch, so later web lines are
                ' skipped but lines already added stay in _reportLines.
                Dim coverStatus As Integer = CInt(da(10).Trim)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecharemota & ResourceStrings.GetString(82438990) _
                   & modelo & ResourceStrings.GetString(82437499) & CStr(coverStatus))

                Dim printerStatus As Integer = CInt(da(4).Trim)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecharemota & ResourceStrings.GetString(82438990) _
                   & modelo & ResourceStrings.GetString(82437485) & CStr(printerStatus))

                Dim suppliesStatus As Integer
                ' A second page from the same host; only entry 1 is used.
                Dim da2 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82356828)), _
                    ResourceStrings.GetString(82356832), CallType.Get, ChrW(13)), String())
                suppliesStatus = CInt(da2(1).Trim)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecharemota & ResourceStrings.GetString(82438990) _
                   & modelo & ResourceStrings.GetString(82390642) & CStr(suppliesStatus))

            Catch ex As Exception

                ' Logs a fixed message, then the exception text, both under the host address; the
                ' SNMP-based steps below still run.
                _logger.TraceLog(hostAddress, ResourceStrings.GetString(82357169))
                _logger.TraceLog(hostAddress, ex.Message)

            End Try


            Try

                ' If index 11 or 12 cannot be read or converted, the Catch skips both
                ' SaveSupplyLevel and the detail line.
                deviceCounter = result.VbList.Item(11).Value.ToString
                ' Always empty here, so the detail line keeps blank columns in these two
                ' positions.
                Dim serialdespachador1 As String = String.Empty
                Dim serialdespachador2 As String = String.Empty
                Dim tonerSpl As String = _dh.Toner
                nModelC = CInt(result.VbList.Item(12).Value.ToString)
                Dim colorTonerSpl As String = _dh.Color_Black
                ' A reported 0 is stored as 1; any other value, such as 3, is kept.
                If nModelC.Equals(0) Then
                    nModelC = 1
                End If

                SaveSupplyLevel(_deviceName, _deviceSerial, fechalocal, oid, contadorBN, modelo, _dh.Toner, _dh.Color_Black, deviceCounter,
                 statusWord, CStr(_dh.Spl_Serial_Doc), nModelC)

                ' Eleven fields joined by ten separators; added only after SaveSupplyLevel returns
                ' without throwing.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecharemota & ResourceStrings.GetString(82438990) _
               & modelo & ResourceStrings.GetString(82438990) & CStr(statusWord) & ResourceStrings.GetString(82438990) & deviceCounter & ResourceStrings.GetString(82438990) _
               & serialdespachador1 & ResourceStrings.GetString(82438990) & serialdespachador2 & ResourceStrings.GetString(82438990) & tonerSpl & ResourceStrings.GetString(82438990) _
                & CStr(nModelC) & ResourceStrings.GetString(82438990) & colorTonerSpl)

            Catch ex As Exception
                _logger.TraceLog(hostAddress, ResourceStrings.GetString(82357125))
                _logger.TraceLog(hostAddress, ex.Message)
            End Try

            'obtener los errores del equipo
            Alertas = GetDeviceAlerts(hostAddress, communityName, snmpVersion)
            ' Both alert calls sit outside any inner Try: an SnmpException from them skips the XML
            ' and inventory step, and any other exception leaves the method.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, communityName, snmpVersion, modelo, _deviceName, _deviceSerial, statusWord)
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(hostAddress, communityName, snmpVersion, contadorBN, oid, modelo, fecharemota)
                ' hw and fw are the fixed resource strings read at the start, not device readings.
                SaveInventoryReport(_deviceName, _deviceSerial, fecharemota, contadorBN, oid, modelo, serialNumber, tonerCyanC, _
               alertaBlack, firmware, nombreEquipoPCL, hostAddress, tonerBlackC, hw, fw)

            Catch ex As Exception

                _logger.TraceLog(hostAddress, ResourceStrings.GetString(82357094))
                _logger.TraceLog(hostAddress, ex.Message)

            End Try


        Catch ex As SnmpSharpNet.SnmpException

            ' Only SnmpSharpNet.SnmpException is handled here; other exception types reach the
            ' caller once Finally has run.
            _logger.TraceLog(hostAddress, ResourceStrings.GetString(82357053))
            _logger.TraceLog(hostAddress, ex.Message)

        Finally

            ' Closes the UDP target whether the poll succeeded or not; the Nothing check covers
            ' failures before it was created, such as a host address that does not parse.
            If target IsNot Nothing Then
                target.Close()
            End If

        End Try


    End Sub

End Class
