' Polls one printer with a single SNMP Get request for 43 object identifiers and turns the reply
' into several outputs. These are five semicolon-separated counter lines in _reportLines, one
' black-toner line in _detailLines plus a SaveSupplyLevel call, alert and event collections, and
' an XML and inventory record. Reply values are read by position, so each VbList index below
' depends on the order in which the identifiers are added. The toner step and the inventory step
' each have their own error logging, so a failure in one does not stop the other, while an
' SnmpException ends the whole poll with a logged entry.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The version text picks the SNMP protocol version, and the reply is always read as a fixed
    ''' positional list.
    ''' </summary>
    Private Sub PollDevice30(ipAddress As String, community As String, version As String, flag As Boolean)
        Try
            Dim request As Pdu
            Dim response As Object
            Dim macAddress As String
            Dim readDate As String
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim tonerSupply As Integer
            Dim deviceId As String
            Dim typeCode As String
            Dim tonerDescription As String
            Dim supplyType As String
            Dim tonerLevel As Integer
            Dim colorName As String
            Dim supplyPart As String
            Dim supplySerial As String
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' Both tags are passed unchanged to SaveInventoryReport at the end.
            Dim startTag As String = "INICIO_PESQUISA_SNMP"
            Dim insertTag As String = "INSERE_PROGRAMACAO_REDE"
            ' One timestamp feeds both the date and the time strings, so they always describe the
            ' same moment.
            Dim readNow As DateTime = DateTime.Now
            readDate = Format(readNow, "dd/MM/yyyy")
            Dim readTime As String = Format(readNow, "HH:mm")

            ' Both lists are cleared first, so after the call they hold only this device's lines.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            ' Trimming and upper-casing lets inputs such as " v2c " match "V2C". The packet object
            ' created here is replaced by whatever target.Request returns.
            Select Case version.ToUpper.Trim

                Case "V1"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "V2C"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim targetIp As IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New SnmpSharpNet.UdpTarget(targetIp, 161, 2000, 1)

            ' Order matters: the Nth identifier added becomes VbList(N-1) in the reply, and the
            ' code below reads indexes 0 to 42.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439832))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82439731))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82398855))
            request.VbList.Add(ResourceStrings.GetString(82402605))
            request.VbList.Add(ResourceStrings.GetString(82398882))
            request.VbList.Add(ResourceStrings.GetString(82398808))
            request.VbList.Add(ResourceStrings.GetString(82402574))
            request.VbList.Add(ResourceStrings.GetString(82403043))
            request.VbList.Add(ResourceStrings.GetString(82402969))
            request.VbList.Add(ResourceStrings.GetString(82403012))
            request.VbList.Add(ResourceStrings.GetString(82402938))
            request.VbList.Add(ResourceStrings.GetString(82402864))
            request.VbList.Add(ResourceStrings.GetString(82402911))
            request.VbList.Add(ResourceStrings.GetString(82404748))
            request.VbList.Add(ResourceStrings.GetString(82404674))
            request.VbList.Add(ResourceStrings.GetString(82404705))
            request.VbList.Add(ResourceStrings.GetString(82335314))
            request.VbList.Add(ResourceStrings.GetString(82335287))
            request.VbList.Add(ResourceStrings.GetString(82335240))
            request.VbList.Add(ResourceStrings.GetString(82335725))
            request.VbList.Add(ResourceStrings.GetString(82335681))
            request.VbList.Add(ResourceStrings.GetString(82335653))
            request.VbList.Add(ResourceStrings.GetString(82340481))
            request.VbList.Add(ResourceStrings.GetString(82340446))
            request.VbList.Add(ResourceStrings.GetString(82340399))
            request.VbList.Add(ResourceStrings.GetString(82340860))
            request.VbList.Add(ResourceStrings.GetString(82340812))
            request.VbList.Add(ResourceStrings.GetString(82396578))


            ' Finally releases the UDP socket even when Request throws; the exception still
            ' reaches the outer handler.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try


            deviceId = response.Pdu.VbList(0).Value.ToString
            typeCode = ResourceStrings.GetString(82335435)
            Dim identifier As String = response.Pdu.VbList(1).Value.ToString
            Dim description As String = response.Pdu.VbList(2).Value.ToString
            statusText = String.Empty

            ' Numeric codes 1 to 4 map to fixed English words, and one more code maps to a
            ' resource text. Any other value leaves statusText empty.
            statusCode = response.Pdu.VbList(3).Value.ToString
            Select Case statusCode
                Case "1"
                    statusText = "up"
                Case "2"
                    statusText = "down"
                Case "3"
                    statusText = "test"
                Case "4"
                    statusText = "reserved"
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            macAddress = response.Pdu.VbList(4).Value.ToString
            ' Index 42 is the last identifier added, so the model is read out of order relative to
            ' its neighbours.
            Dim model As String = response.Pdu.VbList(42).Value.ToString
            ' The "Hex-STRING:" prefix is stripped so HexToString receives only the hex digits.
            Dim decodedName As String = Me.HexToString(response.Pdu.VbList(5).Value.ToString.Replace("Hex-STRING:", String.Empty))
            Dim decodedInfo As String = Me.HexToString(response.Pdu.VbList(6).Value.ToString.Replace("Hex-STRING:", String.Empty))

            ' CInt throws on non-numeric text. That exception is not an SnmpException, so it
            ' escapes this method to the caller.
            tonerSupply = CInt(response.Pdu.VbList(37).Value.ToString)
            Dim tonerWaste As Integer = CInt(response.Pdu.VbList(38).Value.ToString)
            Dim fuserOil As Integer = CInt(response.Pdu.VbList(39).Value.ToString)
            Dim transferKit As Integer = CInt(response.Pdu.VbList(40).Value.ToString)
            Dim drumKit As Integer = CInt(response.Pdu.VbList(41).Value.ToString)


            ' Each line has the layout name;serial;date;mac;label;value, for example "...;Toner
            ' Waste;12".
            Me._reportLines.Add(Me._deviceName & ";" & Me._deviceSerial & ";" & readDate & ";" & macAddress & ";" & "Toner Supply;" & tonerSupply)
            Me._reportLines.Add(Me._deviceName & ";" & Me._deviceSerial & ";" & readDate & ";" & macAddress & ";" & "Toner Waste;" & tonerWaste)
            Me._reportLines.Add(Me._deviceName & ";" & Me._deviceSerial & ";" & readDate & ";" & macAddress & ";" & "Fusor Oil;" & fuserOil)
            Me._reportLines.Add(Me._deviceName & ";" & Me._deviceSerial & ";" & readDate & ";" & macAddress & ";" & "Transfer Kit;" & transferKit)
            Me._reportLines.Add(Me._deviceName & ";" & Me._deviceSerial & ";" & readDate & ";" & macAddress & ";" & "Drum Kit;" & drumKit)


            ' Toner parsing and saving have their own handler, so a bad toner reply is logged and
            ' polling continues with alerts and inventory.
            Try

                tonerDescription = String.Empty
                supplyPart = String.Empty
                supplySerial = String.Empty
                supplyType = String.Empty
                tonerLevel = 0
                colorName = String.Empty

                supplyType = Me._dh.Toner
                tonerDescription = response.Pdu.VbList(7).Value.ToString
                ' The current level (index 8) is divided by the maximum (index 9) as a Double,
                ' then multiplied by 100 and rounded into an Integer. For example, 45/90 gives 50,
                ' and 1/3 gives 33.33, which becomes 33. A maximum of 0 yields a non-finite value,
                ' whose conversion throws and lands in the catch below.
                tonerLevel = (CInt(response.Pdu.VbList(8).Value.ToString) / CInt(response.Pdu.VbList(9).Value.ToString)) * 100
                colorName = Me._dh.Color_Black
                supplySerial = String.Empty

                ' Fields in order: name, serial, date, mac, supply counter, description, part,
                ' serial, type, percent, colour. Part and supply serial are always empty here.
                Me._detailLines.Add(Me._deviceName + ";" + Me._deviceSerial + ";" + readDate + ";" + macAddress + ";" + CStr(tonerSupply) + ";" + tonerDescription + ";" + supplyPart + ";" + supplySerial + ";" + supplyType + ";" + CStr(tonerLevel) + ";" + colorName)

                ' Unlike the detail line, this call receives the HH:mm time rather than the date.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceId, typeCode, macAddress, supplyType, colorName, tonerDescription, tonerSupply, supplyPart, tonerLevel)

            Catch ex As Exception
                ' Each error block writes a blank line, a message, the IP, the exception text and
                ' another blank line, then calls GravaLogError.
                Me._errorLog.Add(String.Empty)
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + " - Erro na inclusão do leitura para o " + "TONER em ")
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ipAddress)
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(String.Empty)
                Me.GravaLogError()
            End Try

            ' These run whether or not the toner step succeeded; any exception here other than an
            ' SnmpException propagates to the caller.
            Me.Alertas = Me.GetDeviceAlerts(ipAddress, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ipAddress, community, version, macAddress, Me._deviceName, Me._deviceSerial, tonerSupply)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this device and the
                ' failure is logged once.
                Me.WriteXMLData(ipAddress, community, version, typeCode, deviceId, macAddress, readDate)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, readDate, typeCode, deviceId, macAddress, model, description, statusText, decodedName, decodedInfo, ipAddress, identifier, startTag, insertTag)

            Catch ex As Exception
                Me._errorLog.Add(String.Empty)
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + " - Erro na inclusão do Equipamento no inventário")
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ipAddress)
                Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(String.Empty)
                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled at this level, so parsing errors outside the inner
            ' blocks are not logged here.
            Me._errorLog.Add(String.Empty)
            Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + " - Erro grave na inclusão do Equipamento")
            Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ipAddress)
            Me._errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy") + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(String.Empty)
            Me.GravaLogError()
        End Try

    End Sub

End Class
