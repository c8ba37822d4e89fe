' Reads counters, supply levels and identification from a network printer over SNMP, and turns
' them into report lines, an XML write and an inventory record, in three variants.
' PollSnmpDevice10 reads six identification values in one multi-variable Get request, then reads
' counters and supplies through the shared query helpers. ImportDeviceRecords and
' ImportDeviceHistory read every value through separate QueryValueText calls. All three clear the
' shared _reportLines and _detailLines buffers before filling them, build each report prefix from
' the _deviceName and _deviceSerial fields rather than from the values read, and call WriteXMLData
' before SaveInventoryReport. Failures while saving go to _errorLog and GravaLogError, while each
' method handles SnmpException in its own way.
Imports System.Text

Imports SnmpSharpNet


Partial Public Class GetData


#Region "Atributos"


#End Region

#Region "Metodos Privados"


    ''' <summary>
    ''' Polls one device with a single Get for identity, status and model, then makes separate
    ''' queries for counters and nine supply items, and finally writes the XML and the inventory
    ''' record. The outer handler catches only SnmpException, so any other exception raised outside
    ''' the inner save block reaches the caller.
    ''' </summary>
    Private Sub PollSnmpDevice10(ByVal ipadress As String, ByVal community As String, ByVal versionSNMP As String,
                       ByVal isPrivate As Boolean)


        Try

            ' This method sets DeviceHomolog to a resource value, while the two import methods
            ' below clear it to an empty string.
            DeviceHomolog = ResourceStrings.GetString(82437252)


            Dim printTotal As Integer
            Dim deviceModel, deviceName, strCommandMIB As String
            Dim objPack As Object
            Dim strAtualData, strAtualDataAux As String
            Dim pdu As Pdu
            Dim printerStatusString, printerStatus As String

            Dim printPrivacy As AgentParameters

            Dim deviceType As String
            Dim Printed1PagesSize, Printed4PagesSize As Integer

            Dim communityString As New OctetString(community)

            ' The community string is the only credential carried by these agent parameters; the
            ' version is set by the Select Case below.
            printPrivacy = New AgentParameters(communityString)

            Dim device_Object_ID As String = ResourceStrings.GetString(82439336)
            Dim device_Serial_Number As String = ResourceStrings.GetString(82439333)

            ' Two timestamps are taken in different formats: strAtualDataAux goes into report
            ' lines, the XML write and the inventory record, and strAtualData goes only to
            ' QueryTonerLevels.
            strAtualDataAux = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strAtualData = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The buffers are class state shared with the other methods, so they must be emptied
            ' before this device's lines are added.
            _reportLines.Clear()

            _detailLines.Clear()

            ' Upper-casing and trimming mean that letter case and surrounding spaces in the
            ' caller's text do not affect the match against the three version keys.
            deviceType = versionSNMP.ToUpper().Trim()


            ' If the text matches none of the three cases, the agent parameters keep the version
            ' they were built with. The packet object created here is replaced by the Request
            ' result in every case.
            Select Case deviceType

                Case ResourceStrings.GetString(82414588)
                    printPrivacy.Version = SnmpVersion.Ver1
                    objPack = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    'Envia request como SNMPv2
                    printPrivacy.Version = SnmpVersion.Ver2
                    objPack = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    'Envia request como SNMPv3
                    printPrivacy.Version = SnmpVersion.Ver3
                    objPack = New SnmpV3Packet()
            End Select


            'criando endereco IP
            Dim deviceIP As New IpAddress(ipadress)

            'criando parametro para consulta SNMP pelo IP
            Dim deviceSNMP As New UdpTarget(deviceIP, 161, 2000, 1)


            'definição do tipo de consulta
            pdu = New Pdu(PduType.Get)

            ' The six OIDs go into one Get request, and the response keeps their order: Item(0)
            ' answers the first Add, Item(1) the second, and so on up to Item(5) for the model.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))

            ' Finally closes the UDP target even when Request throws. An SnmpException from a
            ' timeout or a bad reply then goes to the outer handler without any later step
            ' running.
            Try
                objPack = deviceSNMP.Request(pdu, printPrivacy)
            Finally
                deviceSNMP.Close()
            End Try

            ' objPack is typed Object, so VbList.Item(n).Value is resolved by late binding; each
            ' value is read by its position in the request.
            deviceName = objPack.VbList.Item(0).Value.ToString

            ' Every method here uses the same resource key for this text, which is passed to the
            ' supply queries, the XML write and the inventory record.
            strCommandMIB = ResourceStrings.GetString(82408263)

            Dim serialNumber As String = objPack.VbList.Item(1).Value.ToString

            Dim printerErrors As String = objPack.VbList.Item(2).Value.ToString

            objPack.VbList.Item(4).Value.ToString()

            Dim hexInfo1, hexInfo2, statusDetail As String
            Dim printedDuplex, printedPagesTotal As Integer

            ' When the returned name equals this resource value, a fixed resource name replaces it
            ' before it reaches the supply queries and the XML write.
            Dim noSuchObject As Boolean = deviceName.Equals(ResourceStrings.GetString(82428940))

            If noSuchObject Then
                deviceName = ResourceStrings.GetString(82348922)
            End If

            ' The status text stays empty when the value matches none of the five cases, and that
            ' empty text is what SaveInventoryReport receives.
            printerStatusString = String.Empty

            printerStatus = objPack.VbList.Item(3).Value.ToString

            ' Each of the five raw status values maps to its own display text. The raw value comes
            ' from the fourth OID of the request, Item(3).
            Select Case printerStatus
                Case ResourceStrings.GetString(82437027)
                    printerStatusString = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatusString = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatusString = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatusString = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatusString = ResourceStrings.GetString(82436943)
            End Select

            deviceModel = objPack.VbList.Item(5).Value.ToString

            ' In this variant these three stay empty and are passed to SaveInventoryReport
            ' unchanged.
            hexInfo1 = String.Empty
            hexInfo2 = String.Empty
            statusDetail = String.Empty

            ' CInt throws if the returned text is not numeric. That exception is not an
            ' SnmpException, so it leaves the method. The value stored here is replaced by the sum
            ' below before it is used.
            printTotal = CInt(objPack.VbList.Item(4).Value.ToString)

            ' Each QueryValueInt call is a separate request to the device, made after the UDP
            ' target above has already been closed.
            Printed1PagesSize = QueryValueInt(ipadress, community, versionSNMP, ResourceStrings.GetString(82408471))
            Printed4PagesSize = QueryValueInt(ipadress, community, versionSNMP, ResourceStrings.GetString(82409131))
            printedDuplex = QueryValueInt(ipadress, community, versionSNMP, ResourceStrings.GetString(82409325))

            ' This is the sum of two separately queried counters; for example, 1200 and 300 give
            ' 1500.
            printedPagesTotal = (QueryValueInt(ipadress, community, versionSNMP, ResourceStrings.GetString(82408933)) +
                               QueryValueInt(ipadress, community, versionSNMP, ResourceStrings.GetString(82409375)))

            ' The total is the sum of the two counters just read; for example, 800 and 150 give
            ' 950. This total opens the report lines and is passed twice to each supply query.
            printTotal = Printed1PagesSize + Printed4PagesSize

            ' Each report line holds the device field, serial field, timestamp and model, joined
            ' by the same separator, followed by a label resource and the integer value, which &
            ' turns into text.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & Printed1PagesSize)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & Printed4PagesSize)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & printedPagesTotal)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & printedDuplex)

            ' Nine supply queries follow, each with three resource keys plus a supply kind and a
            ' colour. The first four use black and the last five use Color_Na. CStr turns the
            ' three Konica fields into text before they are passed.
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Waste_Toner, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Na, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Transfer_Roller, _dh.Color_Na, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryTonerLevels(ipadress, community, versionSNMP, strAtualData, printTotal, printTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), CStr(_dh.Konica_Toner_Filter), _dh.Color_Na, deviceName, strCommandMIB, _deviceSerial, deviceModel)

            ' The XML write runs first. If it throws, SaveInventoryReport is skipped and only the error
            ' block below is written.
            Try

                WriteXMLData(ipadress, community, versionSNMP, strCommandMIB, deviceName, deviceModel, strAtualDataAux)

                ' The inventory record gets both the _deviceName and _deviceSerial fields and the
                ' name and serial read from the device. The object-ID and serial keys here differ
                ' from those used by the two import methods.
                SaveInventoryReport(_deviceName, _deviceSerial, strAtualDataAux, strCommandMIB, deviceName, deviceModel, statusDetail, printerErrors, printerStatusString,
                               hexInfo1, hexInfo2, ipadress, serialNumber, device_Object_ID, device_Serial_Number)

            Catch exc As Exception

                ' The save-error block is framed by the same separator line before and after, and
                ' it ends with the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs only after all four entries have been added to _errorLog.
                GravaLogError()

            End Try

        Catch exc As SnmpSharpNet.SnmpException

            ' Unlike the save-error block, the SNMP-error block also records the device address,
            ' so a failed poll can be traced to its printer.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipadress)

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Reads each identification value, counter and colour toner level through its own
    ''' QueryValueText call, gathers device alerts and events, and then writes the XML and the
    ''' inventory record. An SnmpException is only traced here and is not added to _errorLog.
    ''' </summary>
    Private Sub ImportDeviceRecords(ByVal ipadress As String, ByVal community As String, ByVal versionSNMP As String,
                       ByVal isPrivate As Boolean)

        Try

            ' These TraceLog calls share one category key and mark the successive stages of the
            ' import.
            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is cleared here, whereas PollSnmpDevice10 sets it to a resource value.
            DeviceHomolog = String.Empty

            _reportLines.Clear()

            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379712))

            Dim deviceModel As String
            Dim printTotal As Integer

            Dim strCommandMIB As String = ResourceStrings.GetString(82408263)

            ' Every QueryValueText call is a separate round trip to the device, so one import
            ' makes many requests.
            Dim deviceName As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82412659))
            deviceModel = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim strAtualDataAux As String
            Dim Printed1PagesSize As Integer
            Dim printerStatus, strAtualData As String
            Dim Printed4PagesSize As Integer

            Dim serialNumber As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim printerErrors As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82442456))
            ' A resource substring is removed from the raw text before HexToString converts what
            ' remains.
            Dim hexInfo1 As String = HexToString(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexInfo2 As String = HexToString(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim nameParts As String() = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(CChar(";"))

            Dim statusDetail As String = String.Empty

            strAtualDataAux = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strAtualData = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These object-ID and serial keys differ from the ones in PollSnmpDevice10, so the
            ' inventory record gets different identifiers from this method.
            Dim device_Object_ID As String = ResourceStrings.GetString(82443000)
            Dim device_Serial_Number As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379703))

            printTotal = 0

            ' CInt throws if a counter reply is not numeric. Only SnmpException is caught below,
            ' so such an error reaches the caller.
            Dim otherPages As Integer = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82409273)))
            Printed1PagesSize = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82408552)))
            Printed4PagesSize = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82409131)))

            ' otherPages is reported on its own line and is not part of the total; for example,
            ' 700 and 50 give 750 whatever otherPages holds.
            printTotal = Printed1PagesSize + Printed4PagesSize

            ' Four lines are written in this order: total, Printed4PagesSize, Printed1PagesSize
            ' and otherPages. The order and labels differ from PollSnmpDevice10's five lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & Printed4PagesSize)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & Printed1PagesSize)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & otherPages)

            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379679))

            printerStatus = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379655))

            ' One query is made per toner colour (cyan, magenta, yellow and black), and each
            ' receives both the total and Printed1PagesSize.
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)

            ' Alertas comes from this class's GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents, which also receives the model, the identity fields and the page
            ' total.
            Alertas = GetDeviceAlerts(ipadress, community, versionSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(ipadress, community, versionSNMP, deviceModel, _deviceName, _deviceSerial, printTotal)

            Try

                ' The XML write runs first; if it throws, SaveInventoryReport is skipped and only
                ' the error block below is written.
                WriteXMLData(ipadress, community, versionSNMP, strCommandMIB, deviceName, deviceModel, strAtualDataAux)

                ' Commas in the hex texts and the serial number become '#', so "AB,12" is saved as
                ' "AB#12". The status argument is passed as an empty string.
                SaveInventoryReport(_deviceName, _deviceSerial, strAtualDataAux, strCommandMIB, deviceName, deviceModel, statusDetail, printerErrors, String.Empty,
                               hexInfo1.Replace(","c, "#"c), hexInfo2.Replace(","c, "#"c), ipadress, serialNumber.Replace(","c, "#"c), device_Object_ID, device_Serial_Number)


            Catch exc As Exception

                ' This save-error block has the same layout as the one in PollSnmpDevice10 and is
                ' flushed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch exc As SnmpSharpNet.SnmpException

            ' An SNMP failure is only traced with its message: nothing is added to _errorLog and
            ' GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379631) & exc.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps, queries and report layout as ImportDeviceRecords, but traces under a
    ''' different category key, so its progress and failures can be told apart in the trace log.
    ''' </summary>
    Private Sub ImportDeviceHistory(ipadress As String, community As String, versionSNMP As String,
                       isPrivate As Boolean)

        Try

            ' All trace entries in this method use this category key instead of the one used by
            ' ImportDeviceRecords.
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379739))

            DeviceHomolog = String.Empty

            _reportLines.Clear()

            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379712))

            Dim deviceModel As String
            Dim printTotal As Integer

            Dim strCommandMIB As String = ResourceStrings.GetString(82408263)

            Dim deviceName As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82412659))
            deviceModel = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim strAtualDataAux As String
            Dim Printed1PagesSize As Integer
            Dim printerStatus, strAtualData As String
            Dim Printed4PagesSize As Integer

            Dim serialNumber As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim printerErrors As String = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82442456))
            ' As above, a resource substring is removed before hex decoding, and the result later
            ' has its commas replaced before saving.
            Dim hexInfo1 As String = HexToString(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexInfo2 As String = HexToString(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim nameParts As String() = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(CChar(";"))


            Dim statusDetail As String = String.Empty

            strAtualDataAux = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strAtualData = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim device_Object_ID As String = ResourceStrings.GetString(82443000)
            Dim device_Serial_Number As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379703))

            printTotal = 0

            ' These counters are converted with CInt, so a non-numeric reply raises an exception
            ' that is not caught in this method.
            Dim otherPages As Integer = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82409273)))
            Printed1PagesSize = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82408552)))
            Printed4PagesSize = CInt(QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82409131)))

            ' The total again excludes otherPages; for example, 700 and 50 give 750.
            printTotal = Printed1PagesSize + Printed4PagesSize

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & printTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & Printed4PagesSize)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & Printed1PagesSize)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strAtualDataAux & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & otherPages)

            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379679))

            printerStatus = QueryValueText(ipadress, community, versionSNMP, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379655))

            ' This makes the same four per-colour toner queries as ImportDeviceRecords, with the
            ' same resource keys.
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, deviceName, strCommandMIB, _deviceSerial, deviceModel)
            QueryCountedSupply(ipadress, community, versionSNMP, strAtualData, printTotal, Printed1PagesSize, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, deviceName, strCommandMIB, _deviceSerial, deviceModel)

            ' Alerts and events are collected after the supply queries and before the XML write.
            Alertas = GetDeviceAlerts(ipadress, community, versionSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(ipadress, community, versionSNMP, deviceModel, _deviceName, _deviceSerial, printTotal)

            Try

                WriteXMLData(ipadress, community, versionSNMP, strCommandMIB, deviceName, deviceModel, strAtualDataAux)

                ' The arguments match ImportDeviceRecords: the status is empty, and commas in the
                ' hex texts and serial become '#'.
                SaveInventoryReport(_deviceName, _deviceSerial, strAtualDataAux, strCommandMIB, deviceName, deviceModel, statusDetail, printerErrors, String.Empty,
                               hexInfo1.Replace(","c, "#"c), hexInfo2.Replace(","c, "#"c), ipadress, serialNumber.Replace(","c, "#"c), device_Object_ID, device_Serial_Number)


            Catch exc As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch exc As SnmpSharpNet.SnmpException

            ' SNMP failures are only traced here, under this method's own category key.
            _logger.TraceLog(ResourceStrings.GetString(82430310), ResourceStrings.GetString(82379631) & exc.Message)

        End Try

    End Sub

#End Region


End Class
