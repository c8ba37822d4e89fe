' Polls one printer with a single SNMP GET request and turns the answers into report lines, toner
' detail lines and saved supply levels, then gathers alerts and writes inventory output. The
' method clears the class's _reportLines and _detailLines and fills them from fixed positions in
' the response's variable-binding list, so each position must match the order in which OIDs are
' added to the request. Counter lines, toner lines and the XML and inventory save each run in
' their own Try. Each of these Try blocks appends a framed entry to _errorLog and calls
' GravaLogError on failure, so a failing stage does not stop the later ones. Only SnmpException is
' caught around the whole method, so other exceptions raised outside those inner blocks reach the
' caller.
Imports System.Text
Imports System.Timers
Imports System.Net.NetworkInformation
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Enumerators
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Net
Imports TorneRo.Resources.Library.DatabaseParameters
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' deviceIp is parsed into an SnmpSharpNet IpAddress and community becomes the agent's
    ''' community string. protocolVersion is upper-cased and trimmed before it is matched, so its
    ''' case and surrounding spaces do not matter.
    ''' </summary>
    Private Sub QueryDevice16(ByVal deviceIp As String, ByVal community As String, ByVal protocolVersion As String, ByVal verbose As Boolean)

        Try
            Dim response As Object
            Dim require As SnmpSharpNet.Pdu
            Dim strSerial As String
            Dim strDate As String
            Dim strSupplyId As String
            Dim strSerialDoc As String
            Dim strToner As String
            Dim valueLevel As Integer
            Dim strColor As String
            Dim strSupplyType As String
            Dim strVendor As String
            Dim strModel As String
            Dim strStatus As String
            Dim valueBW As Integer
            Dim valueColor As Integer
            Dim strStatusCode As String
            Dim strText As String

            '' Criação do Objeto de Acesso
            Dim oOctString As New SnmpSharpNet.OctetString(community)
            ' Only the community string is set here; the SNMP version is set by the Select Case
            ' below, before the request is sent.
            Dim oParameters As New SnmpSharpNet.AgentParameters(oOctString)

            ' These two tags are passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim strReportTag1 As String = ResourceStrings.GetString(82443000)
            Dim strReportTag2 As String = ResourceStrings.GetString(82437233)

            ' strDate goes into every report and detail line of this call, so all lines for one
            ' poll share one timestamp. strText is only passed on to SaveSupplyLevel.
            strDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            strText = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing first means both lists hold only this poll's lines. A failure later in the
            ' method leaves them partly filled rather than holding an earlier device's data.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If no case matches, oParameters.Version keeps whatever AgentParameters set, and
            ' response stays Nothing until Request assigns it.
            Select Case protocolVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    oParameters.Version = SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    oParameters.Version = SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    oParameters.Version = SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim oIpAddress As New SnmpSharpNet.IpAddress(deviceIp)
            ' SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim oTarget As New SnmpSharpNet.UdpTarget(oIpAddress, 161, 2000, 1)

            ' One GET PDU carries every OID, and the reply lists values in the same order they are
            ' added. Inserting or removing an Add shifts every VbList.Item index read below,
            ' including the toner pairs 15 to 22 and the sum of 23 and 24.
            require = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            require.VbList.Add(ResourceStrings.GetString(82386066))
            require.VbList.Add(ResourceStrings.GetString(82347510))
            require.VbList.Add(ResourceStrings.GetString(82442456))
            require.VbList.Add(ResourceStrings.GetString(82442432))
            require.VbList.Add(ResourceStrings.GetString(82357710))
            require.VbList.Add(ResourceStrings.GetString(82357666))
            require.VbList.Add(ResourceStrings.GetString(82386066))
            require.VbList.Add(ResourceStrings.GetString(82386066))
            require.VbList.Add(ResourceStrings.GetString(82346648))
            require.VbList.Add(ResourceStrings.GetString(82352634))
            require.VbList.Add(ResourceStrings.GetString(82352596))
            require.VbList.Add(ResourceStrings.GetString(82352558))
            require.VbList.Add(ResourceStrings.GetString(82346689))
            require.VbList.Add(ResourceStrings.GetString(82352660))
            require.VbList.Add(ResourceStrings.GetString(82352505))
            require.VbList.Add(ResourceStrings.GetString(82442369))
            require.VbList.Add(ResourceStrings.GetString(82346378))
            require.VbList.Add(ResourceStrings.GetString(82437954))
            require.VbList.Add(ResourceStrings.GetString(82353042))
            require.VbList.Add(ResourceStrings.GetString(82442932))
            require.VbList.Add(ResourceStrings.GetString(82353005))
            require.VbList.Add(ResourceStrings.GetString(82442826))
            require.VbList.Add(ResourceStrings.GetString(82352964))
            require.VbList.Add(ResourceStrings.GetString(82353080))
            require.VbList.Add(ResourceStrings.GetString(82353286))

            '' Resposta SNMP
            Try
                ' The Finally closes the UDP target even when Request throws, and an SnmpException
                ' from the request then goes to the outer Catch.
                response = oTarget.Request(require, oParameters)
            Finally
                oTarget.Close()
            End Try

            ' response is declared As Object, so these member calls are late-bound. Reads of items
            ' 0 to 5 sit outside any inner Try, so an index or conversion error here is not an
            ' SnmpException and leaves the method uncaught.
            strVendor = response.VbList.Item(0).Value.ToString
            ' The model is a fixed resource string, not a value read from the device.
            strModel = ResourceStrings.GetString(82433515)
            Dim strField1 As String = response.VbList.Item(1).Value.ToString
            Dim strField2 As String = response.VbList.Item(2).Value.ToString
            strStatus = String.Empty
            strStatusCode = response.VbList.Item(3).Value.ToString

            ' A status code that matches none of the cases leaves strStatus empty, and that empty
            ' string is what SaveInventoryReport receives.
            Select Case strStatusCode
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            strSerial = response.VbList.Item(4).Value.ToString
            Dim strField5 As String = response.VbList.Item(5).Value.ToString
            ' Both extras stay empty and fill their positions in the SaveInventoryReport call.
            Dim strExtra1 As String = String.Empty
            Dim strExtra2 As String = String.Empty

            ''Escreve Valores Obtidos
            valueBW = response.VbList.Item(8).Value.ToString
            ' Each report line joins device name, device serial, date and serial with one
            ' separator string, then appends a tag and the value. The value assigned to valueBW
            ' just above is a string converted implicitly to Integer, so non-numeric text throws
            ' InvalidCastException outside the inner Try blocks.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82436922) & valueBW)

            Try
                ' Lines added before a failure in this block stay in _reportLines, and the
                ' remaining counter lines are skipped.
                Dim valueItem9 As Integer = response.VbList.Item(9).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443894) & valueItem9)

                ' valueColor is set only here. If an earlier line in this block throws, it keeps
                ' its default of 0, and the cyan, magenta and yellow detail lines and SaveSupplyLevel
                ' calls receive 0.
                valueColor = response.VbList.Item(10).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443870) & valueColor)

                Dim valueItem11 As Integer = response.VbList.Item(11).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437526) & valueItem11)

                Dim valueItem12 As Integer = response.VbList.Item(12).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437538) & valueItem12)

                Dim valueItem13 As Integer = response.VbList.Item(13).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82380239) & valueItem13)

                Dim valueItem14 As Integer = response.VbList.Item(14).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82390642) & valueItem14)

                ' CInt parses both strings before adding, so "40" and "60" give 100 rather than
                ' the text "4060".
                Dim valueItems23And24 As Integer = CInt(response.VbList.Item(23).Value.ToString) + CInt(response.VbList.Item(24).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437485) & valueItems23And24)

            Catch er As Exception

                ' The entry is framed by the same separator line at start and end, with
                ' timestamped lines for the stage, the device IP and the exception message between
                ' them.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & er.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' The log is flushed right away, so execution continues into the toner block even
                ' after this failure.
                GravaLogError()

            End Try

            '' Escreve Valores dos Toners
            Try
                'Black Count
                strSupplyId = response.VbList.Item(15).Value.ToString
                ' _dh values are read again for each colour, so the detail line and save use
                ' whatever _dh holds at that moment.
                strSerialDoc = _dh.Spl_Serial_Doc
                strSupplyType = ResourceStrings.GetString(82392178)
                strToner = _dh.Toner
                valueLevel = response.VbList.Item(16).Value.ToString
                strColor = _dh.Color_Black

                ' Detail fields in order: device name, device serial, date, serial, page counter,
                ' supply id, serial doc, supply type, toner, level and colour. Black uses valueBW
                ' as its counter.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & valueBW & ResourceStrings.GetString(82438990) & strSupplyId & ResourceStrings.GetString(82438990) & strSerialDoc & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & strToner & ResourceStrings.GetString(82438990) & valueLevel & ResourceStrings.GetString(82438990) & strColor)

                ' SaveSupplyLevel receives the second timestamp, strText, where the detail line
                ' holds strDate.
                SaveSupplyLevel(_deviceName, _deviceSerial, strText, strVendor, strModel, strSerial, strToner, strColor, strSupplyId, valueBW, strSerialDoc, valueLevel)

                'Cyan Count
                strSupplyId = response.VbList.Item(17).Value.ToString
                strSerialDoc = _dh.Spl_Serial_Doc
                strSupplyType = ResourceStrings.GetString(82392178)
                strToner = _dh.Toner
                ' Each colour reads an adjacent pair: supply id at the odd index and level at the
                ' next, so 17 and 18 for cyan, 19 and 20 for magenta, 21 and 22 for yellow.
                valueLevel = response.VbList.Item(18).Value.ToString
                strColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & valueColor & ResourceStrings.GetString(82438990) & strSupplyId & ResourceStrings.GetString(82438990) & strSerialDoc & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & strToner & ResourceStrings.GetString(82438990) & valueLevel & ResourceStrings.GetString(82438990) & strColor)

                ' Cyan, magenta and yellow all pass valueColor as the counter, not a per-colour
                ' count.
                SaveSupplyLevel(_deviceName, _deviceSerial, strText, strVendor, strModel, strSerial, strToner, strColor, strSupplyId, valueColor, strSerialDoc, valueLevel)

                'Magenta Count
                strSupplyId = response.VbList.Item(19).Value.ToString
                strSerialDoc = _dh.Spl_Serial_Doc
                strSupplyType = ResourceStrings.GetString(82392178)
                strToner = _dh.Toner
                valueLevel = response.VbList.Item(20).Value.ToString
                strColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & valueColor & ResourceStrings.GetString(82438990) & strSupplyId & ResourceStrings.GetString(82438990) & strSerialDoc & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & strToner & ResourceStrings.GetString(82438990) & valueLevel & ResourceStrings.GetString(82438990) & strColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, strText, strVendor, strModel, strSerial, strToner, strColor, strSupplyId, valueColor, strSerialDoc, valueLevel)

                'Yellow Count
                strSupplyId = response.VbList.Item(21).Value.ToString
                strSerialDoc = _dh.Spl_Serial_Doc
                strSupplyType = ResourceStrings.GetString(82392178)
                strToner = _dh.Toner
                valueLevel = response.VbList.Item(22).Value.ToString
                strColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & valueColor & ResourceStrings.GetString(82438990) & strSupplyId & ResourceStrings.GetString(82438990) & strSerialDoc & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & strToner & ResourceStrings.GetString(82438990) & valueLevel & ResourceStrings.GetString(82438990) & strColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, strText, strVendor, strModel, strSerial, strToner, strColor, strSupplyId, valueColor, strSerialDoc, valueLevel)

            Catch er As Exception
                ' If a later colour fails, the earlier colours' detail lines and SaveSupplyLevel
                ' calls have already run and are not undone.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350314))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & er.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' These calls sit outside the inner Try blocks, so only an SnmpException from them is
            ' handled here. Eventos also receives the serial and black counter read above; if the
            ' counter conversion failed earlier, the method never got this far.
            Alertas = GetDeviceAlerts(deviceIp, community, protocolVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, protocolVersion, strSerial, _deviceName, _deviceSerial, valueBW)

            ''Escreve ficheiro XML
            Try

                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped and
                ' only the error entry is written.
                WriteXMLData(deviceIp, community, protocolVersion, strModel, strVendor, strSerial, strDate)
                ' The arguments are positional strings, so their order must match the
                ' SaveInventoryReport parameter list exactly.
                SaveInventoryReport(_deviceName, _deviceSerial, strDate, strModel, strVendor, strSerial, strField5, strField2, strStatus, strExtra1, strExtra2, deviceIp, strField1, strReportTag1, strReportTag2)

            Catch er As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This entry omits the device IP line that the other two inner handlers log.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & er.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached for an SnmpException from the request or the alert calls. The lists keep
            ' whatever was added before the exception.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
