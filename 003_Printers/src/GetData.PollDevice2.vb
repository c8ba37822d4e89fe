' Polls one printer over SNMP with a single Get request and turns the replies into report and
' supply records. The replies are read back by position, so the order of the request's OID list
' decides what each value means. It first clears the shared _reportLines and _detailLines, then
' fills them with one summary line and one line per supply. After that it hands the values to the
' save, counter, XML and alert routines. Most failures are logged through _errorLog and
' GravaLogError, and DeviceHomolog changes from its default only when the whole sequence finishes.
Imports System.Math
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Printer must be text that IpAddress can parse. Protocol is trimmed and upper-cased before it
    ''' is compared with the three version keys, and Community becomes the SNMP community string.
    ''' </summary>
    Private Sub PollDevice2(ByVal Printer As String, ByVal Community As String, ByVal Protocol As String)

        'Estado default de Homologação
        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            Dim Result As Object
            Dim RequestPdu As Pdu

            Dim CommunityString As OctetString = New OctetString(Community)
            Dim params As AgentParameters = New AgentParameters(CommunityString)

            Dim ReadMethod, CounterType As String
            Dim DateText, DateKey As String

            Dim ServDescr, StatusText, DeviceModel As String
            Dim ServAddress, ServContact, ServName As String
            Dim DetailText1, DetailText2 As String
            Dim PageCount As Integer
            Dim ServServices, ServicesText As String

            Dim TonerName, TonerText, TonerExtra As String
            Dim TonerLevel, TonerMax As Integer
            Dim KitName, KitText, KitExtra As String
            Dim KitLevel, KitMax As Integer

            Dim PrinterAddress As IpAddress
            Dim Target As UdpTarget

            ReadMethod = ResourceStrings.GetString(82439336)
            CounterType = ResourceStrings.GetString(82439333)

            ' Both timestamps come from separate reads of DateTime.Now. DateText goes into the
            ' report and detail lines and the XML and inventory calls, while DateKey is passed
            ' only to SaveSupplyLevel.
            DateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DateKey = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class state shared with other members. Clearing them here keeps lines
            ' from an earlier poll out of this device's output.
            _reportLines.Clear() : _detailLines.Clear()

            ' When Protocol matches none of the cases, params keeps the version its constructor
            ' gave it. The packet stored in Result only sets its initial type, because the Request
            ' call below replaces it.
            Select Case Protocol.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    params.Version = SnmpVersion.Ver1 'SNMP v1
                    Result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    params.Version = SnmpVersion.Ver2 'SNMP v2c
                    Result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    params.Version = SnmpVersion.Ver3 'SNMP v3
                    Result = New SnmpV3Packet
            End Select

            PrinterAddress = New IpAddress(Printer)
            ' The target uses UDP port 161, a 2000 ms timeout and one retry, so an unreachable
            ' printer fails fast with an SnmpException.
            Target = New UdpTarget(PrinterAddress, 161, 2000, 1)

            'Pedido genérico de contadores e alarmes
            RequestPdu = New Pdu(PduType.Get)

            ' The position of each Add, counted from 0, is the index later used to read its value.
            ' Inserting or reordering an entry shifts the meaning of every read below.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82433742))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439309))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439279))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442401))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442339))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442745))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442715))

            'Pedido SNMP
            Try
                ' Close runs in Finally, so the UDP socket is released even when Request throws.
                ' The exception still reaches the outer SnmpException handler.
                Result = Target.Request(RequestPdu, params)
            Finally
                Target.Close()
            End Try

            ' Result is typed Object, so each value is reached late-bound through three chained
            ' CallByName calls, with the reply index passed to the middle one. Index 0 here feeds
            ' ServDescr, 1 DeviceModel, 2 ServAddress, 4 ServContact and 6 ServName.
            ServDescr = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            DeviceModel = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ServAddress = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ServContact = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ServName = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            DetailText1 = String.Empty
            DetailText2 = String.Empty

            ' Indices 3 and 5 are first read as integers, so a reply of 42 yields the text 42.
            ' When CInt throws on non-numeric text, the fallback removes a fixed substring and
            ' decodes the rest with HexToString.
            Try
                DetailText1 = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()).ToString()
            Catch ex As Exception
                DetailText1 = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try

            Try
                DetailText2 = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()).ToString()
            Catch ex As Exception
                DetailText2 = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try

            ' This conversion has no local Try. A non-numeric reply at index 8 throws an exception
            ' that the outer handler does not catch, since that handler catches only
            ' SnmpException. The exception then leaves PollDevice2 and DeviceHomolog keeps its
            ' default.
            PageCount = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ServicesText = String.Empty
            ServServices = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The text at index 7 is matched exactly against five keys, each mapping to a label.
            ' Any other value leaves ServicesText empty.
            Select Case ServServices
                Case ResourceStrings.GetString(82437027)
                    ServicesText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ServicesText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ServicesText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ServicesText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ServicesText = ResourceStrings.GetString(82436943)
            End Select

            StatusText = ResourceStrings.GetString(82439669)

            ' The summary line joins name, serial, date and model with the shared separator, then
            ' appends PageCount after a different separator string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateText & ResourceStrings.GetString(82438990) & DeviceModel & ResourceStrings.GetString(82436922) & PageCount)

            ' The counter routine runs after the summary line exists. It receives the same
            ' identity, timestamp and model, so its output lines up with this poll.
            LexmarkGetCounters_sheets(Printer, Protocol, Community, _deviceName, _deviceSerial, DateText, DeviceModel)

            ' Toner and maintenance kit each have their own Try, so a failure in one is logged and
            ' the other is still attempted.
            Try
                TonerText = String.Empty
                TonerExtra = String.Empty
                ' Indices 9, 10 and 11 give the toner name, maximum and current level.
                TonerName = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                TonerText = String.Empty
                TonerMax = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                TonerLevel = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                ' The percentage is computed with floating division before CInt rounds it. For
                ' example, level 37 of max 50 gives 0.74 × 100 = 74, and 1 of 3 gives 33.33, which
                ' rounds to 33. A max of 0 yields Infinity or NaN, CInt throws, and the Catch
                ' below logs it instead of writing a line.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateText & ResourceStrings.GetString(82438990) & DeviceModel & ResourceStrings.GetString(82438990) & PageCount & ResourceStrings.GetString(82438990) & TonerName & ResourceStrings.GetString(82438990) & TonerText & ResourceStrings.GetString(82438990) & TonerExtra & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CInt(TonerLevel / TonerMax * 100) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateKey, ServDescr, StatusText, DeviceModel, _dh.Toner, _dh.Color_Black, TonerName, PageCount, TonerText, CInt(TonerLevel / TonerMax * 100))
            Catch ex As Exception
                ' Each error entry is framed by the same marker line above and below, with
                ' timestamped lines naming the printer and the exception message. GravaLogError
                ' runs only after all of them are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437410))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                KitText = String.Empty
                KitExtra = String.Empty
                ' The kit name comes from the _dh constant rather than from a reply, and its max
                ' and level are read from indices 13 and 14.
                KitName = _dh.Maintenance_Kit
                KitText = String.Empty
                KitMax = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                KitLevel = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                ' The percentage follows the same rule as the toner line, so a zero KitMax ends in
                ' the Catch below.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateText & ResourceStrings.GetString(82438990) & DeviceModel & ResourceStrings.GetString(82438990) & PageCount & ResourceStrings.GetString(82438990) & KitName & ResourceStrings.GetString(82438990) & KitText & ResourceStrings.GetString(82438990) & KitExtra & ResourceStrings.GetString(82438990) & _dh.Maintenance_Kit & ResourceStrings.GetString(82438990) & CInt(KitLevel / KitMax * 100) & ResourceStrings.GetString(82438990) & _dh.Color_Na)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateKey, ServDescr, StatusText, DeviceModel, _dh.Maintenance_Kit, _dh.Color_Na, KitName, PageCount, KitText, CInt(KitLevel / KitMax * 100))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437410))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' WriteXMLData and SaveInventoryReport share one Try, so a failure in WriteXMLData skips
            ' SaveInventoryReport. DetailText2 is passed ahead of DetailText1, and this order must
            ' match SaveInventoryReport's parameters.
            Try
                WriteXMLData(Printer, Community, Protocol, StatusText, ServDescr, DeviceModel, DateText)
                SaveInventoryReport(_deviceName, _deviceSerial, DateText, StatusText, ServDescr, DeviceModel, ServAddress, ServName, ServicesText, DetailText2, DetailText1, Printer, ServContact, ReadMethod, CounterType)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lookups run only after the data above was read without an SnmpException.
            ' Each takes the same address, community and protocol, and the event lookup also gets
            ' the model, identity and page count gathered above.
            Alertas = GetDeviceAlerts(Printer, Community, Protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(Printer, Community, Protocol, DeviceModel, _deviceName, _deviceSerial, PageCount)

            ' The status moves from the default set at entry to this value only when every step
            ' above has completed.
            DeviceHomolog = ResourceStrings.GetString(82437853)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
