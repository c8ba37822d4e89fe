' Polls one printer over SNMP and turns its answers into report, supply-level, alert and inventory
' records. PollDevice12 picks the protocol version from Versao, sends one batched GET for most
' fields, then makes separate QueryValueInt and QueryValueText calls for the cycle count and
' supply readings. It resets and refills the shared _reportLines and _detailLines lists, hands
' supply rows to SaveSupplyLevel, and ends with alert collection, WriteXMLData and
' SaveInventoryReport. The supply and inventory steps each have their own Try block, so a failure
' there is logged and the poll goes on, while SNMP library errors elsewhere end the poll.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' IP, Comunidade and Versao are passed unchanged to every follow-up query, so the agent,
    ''' community string and version stay the same for the whole poll.
    ''' </summary>
    Private Sub PollDevice12(ByVal IP As String, ByVal Comunidade As String, ByVal Versao As String, ByVal SendPrinterList As Boolean)
        Dim ObjTarget As UdpTarget
        Dim Resposta As Object
        Dim RequestPdu As Pdu
        Dim DeviceName As String
        Dim FirmwareVersion As String
        Dim SerialNumber As String
        Dim Contact As String
        Dim Status As String
        Dim TonerLevel As String
        Dim HourCounter As Integer
        Dim ColorTonerName As String
        Dim TonerLevelD As Integer
        Dim TonerColor As String
        Dim SupplyName As String
        Dim ModelName As String
        Dim Manufacturer As String
        Dim CycleCount As Integer

        Try
            Dim Parameter As OctetString = New OctetString(Comunidade)
            Dim AgentParams As AgentParameters = New AgentParameters(Parameter)
            ' Delimiter and FileName go only to SaveInventoryReport. TimeField stamps the report,
            ' detail and inventory rows, while TimeAlert uses its own format and goes only to
            ' SaveSupplyLevel.
            Dim Delimiter As String = ResourceStrings.GetString(82439336)
            Dim FileName As String = ResourceStrings.GetString(82439333)
            Dim TimeField As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim TimeAlert As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim ColorNA As String
            Dim WasteLevel As Integer

            ' Both lists are class fields, cleared here so that each poll starts with only this
            ' device's rows.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Versao is upper-cased and trimmed before matching, so letter case and surrounding
            ' spaces in the setting do not matter. The request uses the version set on
            ' AgentParams, and the packet made in each branch is replaced by the reply from
            ' Request.
            Select Case Versao.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    AgentParams.Version = SnmpVersion.Ver1
                    Resposta = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    AgentParams.Version = SnmpVersion.Ver2
                    Resposta = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    AgentParams.Version = SnmpVersion.Ver3
                    Resposta = New SnmpV3Packet

            End Select

            Dim Agent As IpAddress = New IpAddress(IP)
            ' Port 161 is the standard SNMP agent port. The request waits 2000 ms and retries
            ' once.
            ObjTarget = New UdpTarget(Agent, 161, 2000, 1)
            RequestPdu = New Pdu(PduType.Get)
            ' One GET carries all of these OIDs, and the reply's VbList keeps the same order, so
            ' the indexes read below depend on the order of these Add calls.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82326636))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82329601))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                Resposta = ObjTarget.Request(RequestPdu, AgentParams)
            Finally
                ' Closing in Finally frees the UDP socket even when Request throws.
                ObjTarget.Close()
            End Try
            FirmwareVersion = Resposta.Pdu.VbList(0).Value.ToString
            ' SerialNumber comes from a resource string, not from the reply, and flows into
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            SerialNumber = ResourceStrings.GetString(82326873)
            TonerLevel = Resposta.Pdu.VbList(1).Value.ToString
            Contact = Resposta.Pdu.VbList(2).Value.ToString
            TonerColor = String.Empty
            ColorTonerName = Resposta.Pdu.VbList(3).Value.ToString
            ' Maps the reported supply name to a colour. A name that matches none of the five
            ' cases leaves TonerColor empty, as set just above.
            Select Case ColorTonerName
                Case ResourceStrings.GetString(82437027)
                    TonerColor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerColor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerColor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerColor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerColor = ResourceStrings.GetString(82436943)
            End Select

            DeviceName = Resposta.Pdu.VbList(4).Value.ToString
            Status = Resposta.Pdu.VbList(5).Value.ToString
            ModelName = HexToString(Resposta.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Manufacturer = HexToString(Resposta.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value text is converted implicitly to Integer. It feeds every report and detail
            ' row and the device-event collection.
            HourCounter = Resposta.Pdu.VbList(8).Value.ToString
            ' The cycle count comes from a separate request, not from the batched reply.
            CycleCount = QueryValueInt(IP, Comunidade, Versao, ResourceStrings.GetString(82332384))

            ' Both report rows share the same prefix of device name, serial, time and polled name.
            ' They differ only in label and value: hour counter first, then cycle count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeField & ResourceStrings.GetString(82438990) & DeviceName & ResourceStrings.GetString(82436922) & HourCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeField & ResourceStrings.GetString(82438990) & DeviceName & ResourceStrings.GetString(82379870) & CycleCount)

            Try
                Dim ColorLevel As String
                Dim TonerLifeCount As String
                Dim LifeCount As String
                ColorLevel = QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82442369))
                TonerLifeCount = String.Empty
                LifeCount = String.Empty
                SupplyName = _dh.Toner
                ' Computes a percentage as the first queried value over the second, times 100. For
                ' example, 1500 / 4000 * 100 = 37.5, which CInt rounds to 38. If the second value
                ' is zero, the result is not finite and CInt throws, so the Catch below logs it
                ' and this row is skipped.
                TonerLevelD = CInt((QueryValueInt(IP, Comunidade, Versao, ResourceStrings.GetString(82442309)) / QueryValueInt(IP, Comunidade, Versao, ResourceStrings.GetString(82442339))) * 100)
                _logger.TraceLog(ResourceStrings.GetString(82331641), TonerLevelD.ToString)
                ColorNA = _dh.Color_Black
                ' The detail row fields, in order, are device, serial, time, polled name, hours,
                ' colour text, two empty life-count fields, supply name, level and colour label.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeField & ResourceStrings.GetString(82438990) & DeviceName & ResourceStrings.GetString(82438990) & HourCounter & ResourceStrings.GetString(82438990) & ColorLevel & ResourceStrings.GetString(82438990) & TonerLifeCount & ResourceStrings.GetString(82438990) & LifeCount & ResourceStrings.GetString(82438990) & SupplyName & ResourceStrings.GetString(82438990) & TonerLevelD & ResourceStrings.GetString(82438990) & ColorNA)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeAlert, FirmwareVersion, SerialNumber, DeviceName, SupplyName, ColorNA, ColorLevel, HourCounter, TonerLifeCount, TonerLevelD)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82331641), ex.Message)
            End Try

            ' The waste supply uses the raw queried value as its level rather than a percentage,
            ' and it is reported with the not-applicable colour label.
            Try
                Dim WasteColor As String
                Dim TonerLifeCount As String
                Dim LifeCount As String

                WasteColor = QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82442279))
                TonerLifeCount = String.Empty
                LifeCount = String.Empty
                SupplyName = _dh.Waste_Toner
                WasteLevel = QueryValueInt(IP, Comunidade, Versao, ResourceStrings.GetString(82442715))
                ColorNA = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeField & ResourceStrings.GetString(82438990) & DeviceName & ResourceStrings.GetString(82438990) & HourCounter & ResourceStrings.GetString(82438990) & WasteColor & ResourceStrings.GetString(82438990) & TonerLifeCount & ResourceStrings.GetString(82438990) & LifeCount & ResourceStrings.GetString(82438990) & SupplyName & ResourceStrings.GetString(82438990) & WasteLevel & ResourceStrings.GetString(82438990) & ColorNA)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeAlert, FirmwareVersion, SerialNumber, DeviceName, SupplyName, ColorNA, WasteColor, HourCounter, TonerLifeCount, WasteLevel)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82331641), ex.Message)
            End Try

            ' Alert and event collection runs even when both supply blocks failed.
            Alertas = GetDeviceAlerts(IP, Comunidade, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Comunidade, Versao, DeviceName, _deviceName, _deviceSerial, HourCounter)

            Try
                ' A failure while writing the XML or the inventory report is framed by separator
                ' lines in _errorLog and flushed by GravaLogError, and the method then returns
                ' normally.
                WriteXMLData(IP, Comunidade, Versao, SerialNumber, FirmwareVersion, DeviceName, TimeField)
                SaveInventoryReport(_deviceName, _deviceSerial, TimeField, SerialNumber, FirmwareVersion, DeviceName, Status, Contact, TonerColor, ModelName, Manufacturer, IP, TonerLevel, Delimiter, FileName)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
