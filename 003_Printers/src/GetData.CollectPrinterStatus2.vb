' Polls one printer over SNMP and turns the answers into counter report rows, per-supply detail
' rows, per-supply database saves, an XML file and an inventory record. The method first sends a
' single Get for ten values. It then runs ten independent blocks (four toner colors, four drum
' colors, belt, fuser), each issuing its own queries through QueryValueText and QueryValueInt and
' saving one supply row. Alerts and events are fetched next, and only then are the XML and
' inventory written. It shares state with the rest of GetData: _reportLines and _detailLines are
' emptied and refilled on every call, and _deviceName, _deviceSerial and _dh supply the fixed
' fields of every row.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations and Structures"

#End Region

#Region "Method"

    ''' <summary>
    ''' The three connection arguments go unchanged to every helper query, so the version text given
    ''' here must be accepted both by the Select Case below and by QueryValueText, QueryValueInt and
    ''' the alert and event readers. Only SnmpException is caught at the outermost level; other
    ''' exceptions from the header section, such as a failed CInt, leave the method.
    ''' </summary>
    Private Sub CollectPrinterStatus2(ipAddress As String, community As String, versionName As String, flagValue As Boolean)
        ' The first argument here is the same one used by the SnmpException trace at the end of
        ' the method, so both entries share it.
        _logger.TraceLog(ResourceStrings.GetString(82426317), ResourceStrings.GetString(82344223))

        Try
            Dim supplyValue, serialDoc, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor, supplyCategory, deviceKey, detailDate As String

            ' Because response is declared As Object, the .Pdu.VbList accesses below are
            ' late-bound and resolved at run time on whatever packet Request returns.
            Dim response As Object
            Dim secondCounter As Integer
            Dim firstValue, fixedValue As String
            Dim requestPdu As Pdu

            Dim totalCounter As Integer
            Dim statusText, reportDate, statusCode As String
            Dim agentParams As AgentParameters

            Dim versionText As String

            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form; the same parameters object also carries the version chosen below.
            Dim communityText As OctetString = New OctetString(community)

            agentParams = New AgentParameters(communityText)
            Dim extraValue1 As String = ResourceStrings.GetString(82443000)
            Dim extraValue2 As String = ResourceStrings.GetString(82439333)
            ' Both timestamps are taken once, so every row from one call shares the same moment.
            ' reportDate goes to the report rows, the XML and the inventory record, and detailDate
            ' goes to the detail rows and SaveSupplyLevel, each with its own resource format.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            detailDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing both lists first means that after the call they hold only this device's
            ' rows: three report rows, plus one detail row for each supply block that finished.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming makes the match ignore case and surrounding spaces; text
            ' matching none of the three cases leaves agentParams.Version as the constructor set
            ' it.
            versionText = versionName.ToUpper.Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentAddress As IpAddress = New IpAddress(ipAddress)

            ' The target sends to UDP port 161, the standard SNMP agent port, waits 2000 ms for a
            ' reply and retries once before Request gives up.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            'Pdu class used for all requests
            requestPdu = New Pdu(PduType.Get)

            'Make SNMP request
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of the ten Add calls fixes the VbList indexes read after the reply: the
            ' first OID added is index 0, this one is index 1, and so on up to index 9. Inserting
            ' or reordering an entry shifts every index used below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335412))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340765))
            requestPdu.VbList.Add(ResourceStrings.GetString(82341743))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340719))
            ' Closing the target in Finally releases it whether Request returns or throws; a
            ' thrown SnmpException still reaches the outer Catch.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Indexes 0 to 2 are kept as raw text for the saves. fixedValue is not read from the
            ' device; it is a resource string passed alongside firstValue to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            firstValue = response.Pdu.VbList(0).Value.ToString
            fixedValue = ResourceStrings.GetString(82335435)
            Dim secondValue As String = response.Pdu.VbList(1).Value.ToString
            Dim thirdValue As String = response.Pdu.VbList(2).Value.ToString

            statusText = String.Empty
            ' The status value is compared as text against five resource codes. Any other value
            ' leaves statusText empty, and that empty text is what SaveInventoryReport receives.
            statusCode = response.Pdu.VbList(3).Value.ToString 'Status
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            ' deviceKey from index 4 appears in every report and detail row and is passed to the
            ' alert, event, XML and save calls.
            deviceKey = response.Pdu.VbList(4).Value.ToString
            ' Index 9 is read here ahead of indexes 5 to 8, which the following lines consume.
            Dim lastValue As String = response.Pdu.VbList(9).Value.ToString
            ' For indexes 5 and 6, every occurrence of one resource-defined substring is removed
            ' from the value text before HexToString converts what is left.
            Dim hexValue1 As String = HexToString(response.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue2 As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The total is the sum of the counters at indexes 7 and 8; for example, 1200 and 800
            ' give totalCounter 2000. CInt on non-numeric text throws InvalidCastException, which
            ' the outer SnmpException handler does not catch.
            totalCounter = CInt(response.Pdu.VbList(7).Value.ToString) + CInt(response.Pdu.VbList(8).Value.ToString)
            Dim firstCounter As Integer = CInt(response.Pdu.VbList(7).Value.ToString)
            secondCounter = CInt(response.Pdu.VbList(8).Value.ToString)

            ' Each report row has the same four leading fields joined by one resource separator,
            ' followed by a resource label and a counter. The three rows carry totalCounter,
            ' firstCounter and secondCounter, in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82436922) & totalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443894) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443870) & secondCounter)

            ' Each supply block follows the same pattern: reset the fields, read a text value,
            ' fill in the category, type and color, compute a percentage from two integer queries,
            ' then add a detail row and save it. Because each block has its own Try, an exception
            ' from a query or from the level conversion ends only that block. That block's row and
            ' save are skipped, and the next block still runs.
            Try
                'Toner - K
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                ' Each block issues three separate helper queries, all with the same connection
                ' arguments as the header request.
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82442369))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                ' The level is the first query over the second as a percentage, rounded by CInt to
                ' the nearest integer with ties to even: 3500 over 10000 gives 35, and 1234 over
                ' 5000 gives 24.68 and thus 25. VB's / divides in floating point, so integer
                ' inputs are not truncated. A zero second value makes the conversion throw, which
                ' ends the block.
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442309)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442339))) * 100)

                supplyColor = _dh.Color_Black

                ' Detail row fields, in order: device name, serial, detailDate, deviceKey, a
                ' counter, supply value, serial doc, category, type, level and color, all joined
                ' by the same separator. Black toner puts totalCounter in the counter field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' The counter passed here is the same one written into the detail row just above;
                ' the two lines are paired this way in every block.
                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, totalCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'Toner - C
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82442279))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442715)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442745))) * 100)

                supplyColor = _dh.Color_Cyan

                ' The cyan, magenta and yellow blocks, for both toner and drum, put secondCounter
                ' in the detail row and the save. The black toner, black drum, belt and fuser
                ' blocks use totalCounter instead.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'Toner - M
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82437954))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82437894)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82437924))) * 100)

                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'Toner - Y
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82442932))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442856)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442902))) * 100)

                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'COLORS, DRUM UNIT - K
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82442826))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                ' The drum blocks reuse the toner category resource but take the type from
                ' _dh.Drum_Photoconductor, each with its own pair of level queries.
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443236)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82442754))) * 100)

                supplyColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, totalCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'COLORS, DRUM UNIT - C
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82443206))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443088)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443134))) * 100)

                supplyColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'COLORS, DRUM UNIT - M
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82443058))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443468)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443498))) * 100)

                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'COLORS, DRUM UNIT - Y
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty
                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82443438))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443320)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443366))) * 100)

                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & secondCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, secondCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'Belt Unit
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty

                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82443290))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Belt

                ' Belt and fuser store the complement of the ratio: a first value of 30000 over a
                ' second of 120000 gives 25, so supplyLevel becomes 75. Ties round to even, as in
                ' the other blocks.
                supplyLevel = CInt(100 - ((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443700)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443730))) * 100))

                supplyColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, totalCounter, serialDoc, supplyLevel)
            Catch
            End Try

            Try
                'Fuser unit
                supplyValue = String.Empty
                serialDoc = String.Empty
                supplyCategory = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty

                supplyValue = QueryValueText(ipAddress, community, versionName, ResourceStrings.GetString(82443670))
                serialDoc = _dh.Spl_Serial_Doc
                supplyCategory = ResourceStrings.GetString(82392178)
                supplyType = _dh.Fuser
                ' Uses the same inverted formula as the belt block, with its own two queries, and
                ' likewise records totalCounter with _dh.Color_Na.
                supplyLevel = CInt(100 - ((QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443557)) / QueryValueInt(ipAddress, community, versionName, ResourceStrings.GetString(82443584))) * 100))

                supplyColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & detailDate & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyCategory & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, detailDate, firstValue, fixedValue, deviceKey, supplyType, supplyColor, supplyValue, totalCounter, serialDoc, supplyLevel)
            Catch
            End Try

            ' Alertas comes from this class's GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents, which also receives the device key, name, serial and total counter.
            ' Both calls sit outside any inner Try, so an SnmpException from either jumps to the
            ' outer handler and skips the XML and inventory writes.
            Alertas = GetDeviceAlerts(ipAddress, community, versionName) 'Obtém alertas
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, versionName, deviceKey, _deviceName, _deviceSerial, totalCounter) 'Obtém eventos
            ' The XML file is written before the data is saved. If writing the XML throws,
            ' SaveInventoryReport is never called, and the failure is logged below.
            Try
                'vamos criar o ficheiro XML com os dados obtidos por SNMP
                WriteXMLData(ipAddress, community, versionName, fixedValue, firstValue, deviceKey, reportDate)
                'e agora vamos inserir os dados obtidos na BD
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, fixedValue, firstValue, deviceKey, lastValue, thirdValue, statusText, hexValue1, hexValue2, ipAddress, secondValue, extraValue1, extraValue2)
            Catch ex As Exception
                ' The failure entry is framed by the same separator resource at its start and end,
                ' with three timestamped lines between: a fixed message, the device address and
                ' the exception message. GravaLogError is called only after all five entries are
                ' added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpExceptions thrown outside the supply blocks and the XML/inventory Try
            ' arrive here, mainly from the header request or the alert and event reads. After a
            ' header failure, both lists stay empty because they were cleared before the request.
            _logger.TraceLog(ResourceStrings.GetString(82426317), ResourceStrings.GetString(82339216) & ex.Message)
        End Try
    End Sub

#End Region

End Class
