' Polls one printer over SNMP with a single Get request for nineteen variables, turns the replies
' into page counters, status alert text and four supply levels, and records them. Results go into
' the shared _reportLines and _detailLines lists, which are cleared first, and out through
' SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Alerts and events come from separate
' calls that reuse the same address, community and version. Reply values are read by position, so
' the order of the variables added to the request must match the positions read. Failures in the
' supply block or the save block are logged and the method goes on; an SnmpException elsewhere
' ends the poll with a logged error.
Imports SnmpSharpNet

Partial Public Class GetData

    '2.19.8.2025
    '''' -----------------------------------------------------------------------------
    '''' <summary>
    '''' Verifica os dados de identificação do equipamento.
    '''' </summary>
    '''' -----------------------------------------------------------------------------
    Private Sub PollDevice20(ByVal pIPAddress As String, ByVal pCommunity As String, ByVal pSnmpVersion As String, ByVal pIsPing As Boolean)
        ' Only SnmpException is caught at this level, so other exceptions outside the two inner
        ' Try blocks reach the caller. That includes a failed CInt on a counter or a late-bound
        ' read on an empty result.
        Try
            Dim pResult As Object
            Dim pPacote As Pdu
            Dim pDeviceMode As String
            Dim pSupplyName As String
            Dim pSupplyLevel As Integer
            Dim pBegin As String
            Dim pSplSerial As String
            Dim pLabel As String
            Dim pColor As String
            Dim pMonoCount As Integer
            Dim pModel As String
            Dim pBrand As String
            Dim pAlerts As String
            Dim pStatusCode As String
            Dim pSnmpParam As AgentParameters
            Dim pTime As String
            Dim pColorCount As Integer
            Dim pCartridge As String
            Dim pVersion As String

            ' SNMP community gets applied with a new SNMP packet.
            Dim pOctet As New OctetString(pCommunity)

            ' The parameters start from the community alone; the version is set just below from
            ' the caller's text.
            pSnmpParam = New AgentParameters(pOctet)

            ' Both values are passed only to SaveInventoryReport.
            Dim pExtraInfo As String = ResourceStrings.GetString(82443000)
            Dim pSourceTag As String = ResourceStrings.GetString(82439333)

            ' Picks up timestamp for begin report
            pBegin = Format(DateTime.Now, ResourceStrings.GetString(82439080)) '1.15.4.2017
            ' pBegin and pTime come from two separate reads of the clock with different formats.
            ' pBegin goes into the report lines, the detail lines, the XML write and the inventory
            ' save, while pTime goes only to SaveSupplyLevel.
            pTime = Format(DateTime.Now, ResourceStrings.GetString(82413824)) '1.15.9.2017

            ' Avoid to keep data in the old list
            _reportLines.Clear() '1.15.9.2017
            ' Both lists are cleared before any network traffic, so a poll that fails at the
            ' request leaves them empty rather than holding the previous device's lines.
            _detailLines.Clear()

            ' The caller's version text is upper-cased and trimmed before it is compared with the
            ' three resource values. Text matching none of them leaves the parameters' version at
            ' its default.
            pVersion = pSnmpVersion.ToUpper.Trim
            Select Case pVersion
                Case ResourceStrings.GetString(82414588)
                    pSnmpParam.Version = SnmpVersion.Ver1

                    ' Alternate way of setting the version
                    pResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    pSnmpParam.Version = SnmpVersion.Ver2

                    ' Alternate way of setting the version
                    pResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    pSnmpParam.Version = SnmpVersion.Ver3

                    ' Alternate way of setting the version
                    pResult = New SnmpV3Packet()
            End Select

            Dim pPrinterIP As New IpAddress(pIPAddress)

            ' Receiving agent must be listening on this port
            ' UdpTarget(IPAddress address, int port, int timeout, int retries)
            Dim pListener As New UdpTarget(pPrinterIP, 161, 2000, 1)

            ' Nineteen variables are added in a fixed order, and the reads below use positions 0
            ' through 18. Inserting, removing or reordering an Add shifts every later read onto
            ' the wrong value.
            pPacote = New Pdu(PduType.Get)
            ' Add some objects to our list
            pPacote.VbList.Add(ResourceStrings.GetString(82386066))
            pPacote.VbList.Add(ResourceStrings.GetString(82439233))
            pPacote.VbList.Add(ResourceStrings.GetString(82439209))
            pPacote.VbList.Add(ResourceStrings.GetString(82436139))
            pPacote.VbList.Add(ResourceStrings.GetString(82331539))
            pPacote.VbList.Add(ResourceStrings.GetString(82331496))
            pPacote.VbList.Add(ResourceStrings.GetString(82397990))
            pPacote.VbList.Add(ResourceStrings.GetString(82398015))
            pPacote.VbList.Add(ResourceStrings.GetString(82439498))
            pPacote.VbList.Add(ResourceStrings.GetString(82331421))
            pPacote.VbList.Add(ResourceStrings.GetString(82335991))
            pPacote.VbList.Add(ResourceStrings.GetString(82442369))
            pPacote.VbList.Add(ResourceStrings.GetString(82442309))
            pPacote.VbList.Add(ResourceStrings.GetString(82442279))
            pPacote.VbList.Add(ResourceStrings.GetString(82442715))
            pPacote.VbList.Add(ResourceStrings.GetString(82437954))
            pPacote.VbList.Add(ResourceStrings.GetString(82437894))
            pPacote.VbList.Add(ResourceStrings.GetString(82442932))
            pPacote.VbList.Add(ResourceStrings.GetString(82442856))

            ' Make SNMP request out on the network and store
            ' the result into a new Pdu instance.
            Try
                ' Whatever the Select Case stored in pResult is replaced here by the reply. With
                ' the target built as 2000 ms and one retry, an unreachable device can hold this
                ' call for about two timeouts before it throws.
                pResult = pListener.Request(pPacote, pSnmpParam)
            Finally
                ' Closing in Finally releases the UDP target even when Request throws, and the
                ' exception then goes on to the outer handler.
                pListener.Close()
            End Try

            ' Each value is fetched with three chained late-bound property reads named by resource
            ' strings. The middle read takes the position index, and the last result is converted
            ' with ToString.
            pModel = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The brand is a fixed resource value, not something read from the device.
            pBrand = ResourceStrings.GetString(82433320)
            ' pSerial and pDeviceName, read from the device, are used only by SaveInventoryReport.
            ' The report and detail lines use the _deviceName and _deviceSerial fields instead.
            Dim pSerial As String = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim pDeviceName As String = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            pAlerts = String.Empty
            pStatusCode = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Five status values each map to their own alert text. Any other status, including an
            ' unexpected one, leaves pAlerts as the empty string set above.
            Select Case pStatusCode
                Case ResourceStrings.GetString(82437027)
                    pAlerts = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    pAlerts = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    pAlerts = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    pAlerts = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    pAlerts = ResourceStrings.GetString(82436943)
            End Select

            pDeviceMode = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim pFavorited As String = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A resource-defined substring is removed from the raw text before HexToString turns
            ' it into the alert code; the alert error at the next position is handled the same
            ' way.
            Dim pAlertCode As String = HexToString(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim pAlertError As String = HexToString(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The three counters go through CInt. Non-numeric text throws InvalidCastException,
            ' and a value beyond Integer.MaxValue throws OverflowException, which is not caught in
            ' this method.
            pMonoCount = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim pTotalCount As Integer = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            pColorCount = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The three report lines share one prefix of name, serial, begin time and mode joined
            ' by the same separator. They differ only in the resource label placed before the
            ' mono, total or colour counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82436922) & pMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82443894) & pTotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82443870) & pColorCount)

            '1.15.5.2017 - Grava o consumo por nível de cartucho
            Try
                ' The locals are reset before the reads, so a failure partway through logs the
                ' error without touching values from earlier steps. Supplies already added and
                ' saved before the failure stay recorded, and later ones are skipped.
                pSupplyName = String.Empty
                pSplSerial = CStr(_dh.Spl_Serial_Doc)
                pLabel = String.Empty
                pCartridge = _dh.Ink_Cartridge
                pSupplyLevel = 0
                pColor = String.Empty

                ' The separator string is stripped from the supply name so that it cannot add a
                ' field to the delimited detail line. That line always has eleven fields: name,
                ' serial, begin, mode, mono count, supply name, supply serial, label, cartridge,
                ' level and colour.
                pSupplyName = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                pSupplyLevel = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                pColor = _dh.Color_Black
                pLabel = String.Empty
                'Preenche na lista Arraylist
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82438990) &
                       pMonoCount & ResourceStrings.GetString(82438990) & pSupplyName & ResourceStrings.GetString(82438990) & pSplSerial & ResourceStrings.GetString(82438990) &
                       pLabel & ResourceStrings.GetString(82438990) & pCartridge & ResourceStrings.GetString(82438990) & pSupplyLevel & ResourceStrings.GetString(82438990) & pColor)
                ' Each of the four supplies uses a name and level pair at positions 11 and 12, 13
                ' and 14, 15 and 16, then 17 and 18. The black supply passes the mono counter to
                ' SaveSupplyLevel.
                SaveSupplyLevel(_deviceName, _deviceSerial, pTime, pModel, pBrand, pDeviceMode, _dh.Ink_Cartridge, _dh.Color_Black, pSupplyName, pMonoCount, pSplSerial, pSupplyLevel)

                pSupplyName = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                pSupplyLevel = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                pColor = _dh.Color_Cyan
                pLabel = String.Empty
                'Preenche na lista Arraylist
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82438990) &
                       pMonoCount & ResourceStrings.GetString(82438990) & pSupplyName & ResourceStrings.GetString(82438990) & pSplSerial & ResourceStrings.GetString(82438990) &
                       pLabel & ResourceStrings.GetString(82438990) & pCartridge & ResourceStrings.GetString(82438990) & pSupplyLevel & ResourceStrings.GetString(82438990) & pColor)
                ' Cyan, magenta and yellow pass pColorCount to SaveSupplyLevel, but their detail
                ' lines still carry pMonoCount in the count field.
                SaveSupplyLevel(_deviceName, _deviceSerial, pTime, pModel, pBrand, pDeviceMode, _dh.Ink_Cartridge, _dh.Color_Cyan, pSupplyName, pColorCount, pSplSerial, pSupplyLevel)

                pSupplyName = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                pSupplyLevel = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                pColor = _dh.Color_Magenta
                pLabel = String.Empty
                'Preenche na lista Arraylist
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82438990) &
                       pMonoCount & ResourceStrings.GetString(82438990) & pSupplyName & ResourceStrings.GetString(82438990) & pSplSerial & ResourceStrings.GetString(82438990) &
                       pLabel & ResourceStrings.GetString(82438990) & pCartridge & ResourceStrings.GetString(82438990) & pSupplyLevel & ResourceStrings.GetString(82438990) & pColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, pTime, pModel, pBrand, pDeviceMode, _dh.Ink_Cartridge, _dh.Color_Magenta, pSupplyName, pColorCount, pSplSerial, pSupplyLevel)

                pSupplyName = CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                pSupplyLevel = CInt(CallByName(CallByName(CallByName(pResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                pColor = _dh.Color_Yellow
                pLabel = String.Empty
                'Preenche na lista Arraylist
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pBegin & ResourceStrings.GetString(82438990) & pDeviceMode & ResourceStrings.GetString(82438990) &
                       pMonoCount & ResourceStrings.GetString(82438990) & pSupplyName & ResourceStrings.GetString(82438990) & pSplSerial & ResourceStrings.GetString(82438990) &
                       pLabel & ResourceStrings.GetString(82438990) & pCartridge & ResourceStrings.GetString(82438990) & pSupplyLevel & ResourceStrings.GetString(82438990) & pColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, pTime, pModel, pBrand, pDeviceMode, _dh.Ink_Cartridge, _dh.Color_Yellow, pSupplyName, pColorCount, pSplSerial, pSupplyLevel)

            Catch ex As Exception
                ' A failure in any supply read or save adds a block of log lines bounded by the
                ' same marker line: a fixed message, the IP and the exception text, then
                ' GravaLogError. After that, execution continues with alerts and the saves.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIPAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Alerts and events are fetched with separate calls using the same address, community
            ' and version. They run whether or not the supply block failed, and they are outside
            ' the inner Try blocks.
            Alertas = GetDeviceAlerts(pIPAddress, pCommunity, pSnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(pIPAddress, pCommunity, pSnmpVersion, pDeviceMode, _deviceName, _deviceSerial, pMonoCount)

            ' If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                '1.15.8.2017 - Grava contadores XML
                WriteXMLData(pIPAddress, pCommunity, pSnmpVersion, pBrand, pModel, pDeviceMode, pBegin)

                ' The inventory save receives both the fields and the values read from the device,
                ' plus the two resource values taken at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, pBegin, pBrand, pModel, pDeviceMode, pFavorited, pDeviceName, pAlerts, pAlertCode, pAlertError, pIPAddress, pSerial, pExtraInfo, pSourceTag)

            Catch ex As Exception
                '3.0.14.2018
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' A failure in the XML write or the inventory save is logged with its own message
                ' resource and does not stop the method.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIPAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException, for example a timeout on the request, is logged with its own
            ' message resource. The caller receives no error, and the lists stay as they were at
            ' the moment of the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & pIPAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
