' Queries one printer over SNMP and HTTP and turns the answers into report lines, database writes,
' alerts and an XML record. A single SNMP Get asks for nine values, which are read back by
' position, decoded and kept in local variables. Six web requests to the same printer add detail
' fields for the supply-level save. Alert and event collection, then the XML write and inventory
' save, run afterwards. Failures are added to _errorLog and flushed with GravaLogError; the inner
' handlers let the method continue, while the outer one ends it.
Imports System.Data.SqlClient
Imports System.Net
Imports SnmpSharpNet



Partial Public Class GetData


    ''' <summary>
    ''' Coleta dados inichiais da impressora e guarda nas listas ARRAY
    ''' </summary>
    Private Sub QueryPrinterSnmp(ByVal ipImpressora As String, ByVal comunidade As String, ByVal versao As String, ByVal definetandodb As Boolean)
        Try



            ' Declared as Object, so the response's fields are read by member name at run time
            ' through CallByName rather than through typed properties.
            Dim snmpResult As Object
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim value4 As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim dateTimeText As String
            Dim value0 As String
            Dim counterValue As Integer
            Dim versionText As String
            Dim value0Parts() As String
            Dim responseLines1() As String
            Dim responseLines2() As String
            Dim responseLines5() As String

            Dim communityString As OctetString
            communityString = New OctetString(comunidade)
            ' The community string is the only credential these agent parameters carry; the SNMP
            ' version is added by the Select below.
            agentParams = New AgentParameters(communityString)


            ' These two defaults are passed unchanged as the last two arguments of
            ' SaveInventoryReport.
            Dim defaultText1 As String = ResourceStrings.GetString(82439336)
            Dim defaultText2 As String = ResourceStrings.GetString(82439333)


            '########## PEGANDO DATA ####################
            dateTimeText = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Two timestamp formats come from separate Date.Now calls. dateText goes only to
            ' SaveSupplyLevel, while dateTimeText is used in the report lines, the XML write and
            ' the inventory save.
            Dim dateText As String = Format(Date.Now, ResourceStrings.GetString(82413824))


            Dim agentAddress As SnmpSharpNet.IpAddress
            ' The target is built further down for UDP port 161, with a 2000 ms timeout and one
            ' retry.
            Dim target As UdpTarget

            ' Both lists are emptied on each call, so afterwards they hold only the lines for this
            ' printer.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Uppercasing and trimming make the version match ignore letter case and surrounding
            ' spaces.
            versionText = versao.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet

                Case Else
            End Select

            'Setting IP address of SNMP Agent you want to contact
            agentAddress = New SnmpSharpNet.IpAddress(ipImpressora)

            'create SNMP target object
            target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)


            'create SNMP packet object and set its type to one of the supported types
            requestPdu = New Pdu(PduType.Get)


            'add object identifiers (OID) to the packet variable binding (VB) list
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' Nine OIDs are added in this order. The response values are later read by zero-based
            ' position, so index 0 is the first OID and index 8 the last; reordering these lines
            ' changes what every value below means.
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))

            'make SNMP request
            Try
                ' Closing the target in Finally releases the UDP socket even when Request throws,
                ' and that exception then goes to the outer SnmpException handler.
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try


            ' Each value is read through the same three-step late-bound chain: a member of the
            ' response, an indexed member at the given position, and a member whose text is taken
            ' with ToString.
            value0 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Splitting on single spaces gives the first token as value0Parts(0), which is passed
            ' with the full value0 to WriteXMLData and SaveInventoryReport. If there is no space,
            ' the first token is the whole string.
            value0Parts = value0.Split(" "c)


            Dim value1 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()


            Dim value2 As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' statusText stays empty when statusCode matches none of the five cases below, and
            ' that empty text is what SaveInventoryReport receives.
            statusText = ""


            statusCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()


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

            ' --------------------------------------------------

            value4 = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The five substrings are removed before HexToString decodes the rest. The variables
            ' are read at positions 5, 7 and 6 and passed to SaveInventoryReport as text5, text7
            ' and text6.
            Dim text5 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), "").Replace(ResourceStrings.GetString(82368270), "").Replace(ResourceStrings.GetString(82372857), "").Replace(ResourceStrings.GetString(82396521), "").Replace(ResourceStrings.GetString(82412121), ""))
            Dim text7 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), "").Replace(ResourceStrings.GetString(82368270), "").Replace(ResourceStrings.GetString(82372857), "").Replace(ResourceStrings.GetString(82396521), "").Replace(ResourceStrings.GetString(82412121), ""))
            Dim text6 As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), "").Replace(ResourceStrings.GetString(82368270), "").Replace(ResourceStrings.GetString(82372857), "").Replace(ResourceStrings.GetString(82396521), "").Replace(ResourceStrings.GetString(82412121), ""))

            ' The page counter must parse as an integer. Non-numeric text makes CInt throw, and
            ' that exception is not caught by this method.
            counterValue = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())


            ' The summary line uses one separator between fields and a different one just before
            ' the counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82436922) & counterValue)

            Try
                ' All six requests use the same address built from the printer IP and differ only
                ' in the second argument. Each result is split on carriage returns, and only
                ' element 1 of each array is used later.
                responseLines1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                responseLines2 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim responseLines3() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim responseLines4() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                responseLines5 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim responseLines6() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                ' The detail line is added before SaveSupplyLevel runs, so it stays in
                ' _detailLines even if the save or the CInt on responseLines5(1) throws.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & value4 & ResourceStrings.GetString(82438990) & CStr(counterValue) & ResourceStrings.GetString(82438990) & responseLines1(1) & ResourceStrings.GetString(82438990) & responseLines2(1) & ResourceStrings.GetString(82438990) & responseLines3(1) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & responseLines5(1) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' Any response array with fewer than two elements, or non-numeric text in
                ' responseLines5(1), throws here and lands in the Catch below, so the supply level
                ' is not saved.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, value0, ResourceStrings.GetString(82433432), value4, _dh.Toner, _dh.Color_Black, responseLines1(1), counterValue, responseLines2(1), CInt(responseLines5(1)))
            Catch ex As Exception
                ' Each error entry is a separator, a timestamped message, the timestamped
                ' exception text and a closing separator. Execution then goes on to the alert
                ' collection.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82325963))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Write in Alerts table
            Alertas = GetDeviceAlerts(ipImpressora, comunidade, versao)
            ' The second call also receives the SNMP results (value4, counterValue) and the device
            ' identity, so it must run after the SNMP parsing above.
            Eventos = _deviceEvents.GetDeviceAlerts(ipImpressora, comunidade, versao, value4, _deviceName, _deviceSerial, counterValue)



            Try

                ' Both calls share one Try, so if the XML write throws, SaveInventoryReport is skipped.
                WriteXMLData(ipImpressora, comunidade, versao, value0Parts(0), value0, value4, dateTimeText)
                ' The status text, the three hex-decoded strings and value1/value2 are used only
                ' in this save.
                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeText, value0Parts(0), value0, value4, text5, value2, statusText, text7, text6, ipImpressora, value1, defaultText1, defaultText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpException
            ' The outer handler also logs the printer IP, which the inner handlers leave out. Any
            ' SNMP failure ends the method here, skipping all the report, web and save steps after
            ' it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82325886))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipImpressora)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub


End Class
