' Polls one printer over SNMP and turns the answer into report lines, supply detail lines, saved
' supply levels, alerts, events and an inventory record. The SNMP version is picked from brand,
' then one Get request carrying fifteen variable bindings goes out, and the reply is read back by
' position. Separate Try blocks wrap the black toner, waste toner and XML plus inventory steps, so
' a failure in one is logged and the later steps still run. At the outer level only SnmpException
' is caught; any other exception thrown outside the inner blocks goes to the caller.
Imports TorneRo.Resources.Library.Terms
Imports TorneRo.Resources.Library.WPF
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text

Imports SnmpSharpNet

Partial Public Class GetData

#Region "   SNMP3"

    ''' <summary>
    ''' enabled is not read anywhere in this method. host, community and brand are also passed on to
    ''' QueryValueText, QueryValueInt and both GetDeviceAlerts calls, so those calls build their own
    ''' requests with the same agent settings.
    ''' </summary>
    Private Sub PollDevice13(host As String, community As String, brand As String, enabled As Boolean)
        Try
            ' Declared As Object, so Output.Pdu further down is late bound and works on whatever
            ' packet type target.Request returns.
            Dim Output As Object
            Dim Resultado As Pdu

            Dim communityString As OctetString

            communityString = New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)

            ' Hostname and Location come from fixed resource strings, not from the device, and are
            ' only passed to SaveInventoryReport.
            Dim Hostname As String = ResourceStrings.GetString(82439336)
            Dim Location As String = ResourceStrings.GetString(82437233)

            ' Date.Now is read twice with two different formats. Dt_Now is used for report lines,
            ' detail lines and inventory, while Hr_Now goes only to SaveSupplyLevel.
            Dim Dt_Now As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim Hr_Now As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' These lists are shared fields of the partial class. Clearing them first means they
            ' hold only this device's lines after the call, and any lines from a previous device
            ' are lost if they were not consumed before.
            _reportLines.Clear()
            _detailLines.Clear()

            ' brand is compared after ToUpper and Trim, so case and surrounding spaces in the
            ' input make no difference to the match.
            Select Case brand.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Output = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Output = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3
                    Output = New SnmpV3Packet

            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(host)
            ' UdpTarget takes the agent address, UDP port 161, a 2000 ms timeout and 1 retry. A
            ' device that stays silent raises an SnmpException, which the outer Catch logs.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The order of the Add calls below fixes the index of each value in the reply. The
            ' fifteen entries map to VbList(0) through VbList(14), so inserting or removing one
            ' shifts every index read after the request.
            Resultado = New Pdu(PduType.Get)

            Resultado.VbList.Add(ResourceStrings.GetString(82412720))
            Resultado.VbList.Add(ResourceStrings.GetString(82326636))

            Resultado.VbList.Add(ResourceStrings.GetString(82439209))
            Resultado.VbList.Add(ResourceStrings.GetString(82436139))

            Resultado.VbList.Add(ResourceStrings.GetString(82392063))
            Resultado.VbList.Add(ResourceStrings.GetString(82326594))
            Resultado.VbList.Add(ResourceStrings.GetString(82397990))

            Resultado.VbList.Add(ResourceStrings.GetString(82326553))
            Resultado.VbList.Add(ResourceStrings.GetString(82327223))

            Resultado.VbList.Add(ResourceStrings.GetString(82327182))
            Resultado.VbList.Add(ResourceStrings.GetString(82327143))
            Resultado.VbList.Add(ResourceStrings.GetString(82327100))
            Resultado.VbList.Add(ResourceStrings.GetString(82439468))

            Resultado.VbList.Add(ResourceStrings.GetString(82439425))
            Resultado.VbList.Add(ResourceStrings.GetString(82439906))

            ' The version comes from agentParams, so the packet objects built in the Select are replaced by
            ' the response here. If brand matches no case, agentParams keeps its default version.
            Try
                Output = target.Request(Resultado, agentParams)
            Finally
                target.Close()
            End Try

            ' VbList(0) through VbList(3) are taken as text. Printer_SN is not read from the
            ' device but set from a fixed resource string.
            Dim Printer_Model As String = Output.Pdu.VbList(0).Value.ToString
            Dim Printer_SN As String = ResourceStrings.GetString(82326873)
            Dim Printer_DeviceType As String = Output.Pdu.VbList(1).Value.ToString
            Dim Printer_DeviceStatus As String = Output.Pdu.VbList(2).Value.ToString

            Dim Printer_StatusText As String = String.Empty
            Dim Printer_StatusCode As String = Output.Pdu.VbList(3).Value.ToString

            ' If the status code matches none of the five cases, Printer_StatusText stays
            ' String.Empty and is still saved with the inventory record.
            Select Case Printer_StatusCode
                Case ResourceStrings.GetString(82437027)
                    Printer_StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Printer_StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Printer_StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Printer_StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Printer_StatusText = ResourceStrings.GetString(82436943)
            End Select

            Dim Printer_SNCode As String = Output.Pdu.VbList(4).Value.ToString
            Dim Printer_BW_InUse As String = Output.Pdu.VbList(5).Value.ToString
            ' For VbList(6) and VbList(7), a resource-defined substring is removed from the text
            ' form first, and the remainder is passed to HexToString.
            Dim Printer_Alerts As String = HexToString(Output.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Printer_SM_InUse As String = HexToString(Output.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws if a reply value is not numeric. These four conversions sit outside any
            ' inner Try, and the outer Catch takes only SnmpException, so such a failure leaves
            ' the method without writing report lines.
            Dim Printer_BW_Capacity As Integer = CInt(Output.Pdu.VbList(8).Value.ToString)
            Dim Printer_BW_Available As Integer = CInt(Output.Pdu.VbList(9).Value.ToString)
            Dim Printer_SM_Capacity As Integer = CInt(Output.Pdu.VbList(10).Value.ToString)
            Dim Printer_SM_Available As Integer = CInt(Output.Pdu.VbList(11).Value.ToString)

            ' Each of the four report lines holds the same device name, serial, date and serial
            ' code prefix. Only the label resource and the counter value differ.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82436922) + CStr(Printer_BW_Capacity))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82437538) + CStr(Printer_BW_Available))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82437526) + CStr(Printer_SM_Capacity))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82437485) + CStr(Printer_SM_Available))

            ' This block handles the black toner supply using VbList(12) as its ID and VbList(13)
            ' and VbList(14) as maximum and current level. An exception here is logged and skips
            ' only this supply.
            Try
                Dim Printer_MKI_ID As String = Output.Pdu.VbList(12).Value.ToString

                Dim Printer_MKI_Descr As String = String.Empty
                Dim Printer_MKI_Type As String = String.Empty
                ' The unit and colour come from fields of _dh, not from the device, and the
                ' description and type stay empty strings.
                Dim Printer_MKI_Unit As String = _dh.Toner

                Dim MKI_Current As Integer = CInt(Output.Pdu.VbList(14).Value.ToString)
                Dim MKI_Max As Integer = CInt(Output.Pdu.VbList(13).Value.ToString)
                ' VB's / returns a Double, and CInt rounds to the nearest integer, with halves
                ' going to the even one. For example, 750/1000*100 gives 75 and 2/3*100 gives 67.
                ' A maximum of 0 yields Infinity or NaN, CInt throws, and the Catch below logs it.
                Dim MKI_Level As Integer = CInt(CInt(Output.Pdu.VbList(14).Value.ToString) / CInt(Output.Pdu.VbList(13).Value.ToString) * 100)
                Dim MKI_Color As String = _dh.Color_Black

                ' The detail line puts Printer_BW_Capacity after the serial code and then the
                ' supply fields, all joined by the same separator resource used in the report
                ' lines.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82438990) + CStr(Printer_BW_Capacity) + ResourceStrings.GetString(82438990) + Printer_MKI_ID + ResourceStrings.GetString(82438990) + Printer_MKI_Descr + ResourceStrings.GetString(82438990) + Printer_MKI_Type + ResourceStrings.GetString(82438990) + Printer_MKI_Unit + ResourceStrings.GetString(82438990) + CStr(MKI_Level) + ResourceStrings.GetString(82438990) + MKI_Color)

                ' SaveSupplyLevel receives Hr_Now rather than Dt_Now, so stored supply rows carry
                ' the second timestamp format.
                SaveSupplyLevel(_deviceName, _deviceSerial, Hr_Now, Printer_Model, Printer_SN, Printer_SNCode, Printer_MKI_Unit, MKI_Color, Printer_MKI_ID, Printer_BW_Capacity, Printer_MKI_Descr, MKI_Level)

            Catch ex As Exception
                ' Every Catch in this method logs the same shape of entry: a delimiter line, a
                ' timestamped message, a timestamped detail, and a closing delimiter. It then
                ' calls GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The waste toner supply is read with two separate queries instead of from the first
            ' reply. Its level is used as returned, with no percentage calculation.
            Try
                Dim Printer_MKI_ID As String = QueryValueText(host, community, brand, ResourceStrings.GetString(82442279))
                Dim Printer_MKI_Descr As String = String.Empty
                Dim Printer_MKI_Type As String = String.Empty
                Dim Printer_MKI_Unit As String = _dh.Waste_Toner
                Dim MKI_Level As Integer = QueryValueInt(host, community, brand, ResourceStrings.GetString(82442715))
                Dim MKI_Color As String = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Dt_Now + ResourceStrings.GetString(82438990) + Printer_SNCode + ResourceStrings.GetString(82438990) + CStr(Printer_BW_Capacity) + ResourceStrings.GetString(82438990) + Printer_MKI_ID + ResourceStrings.GetString(82438990) + Printer_MKI_Descr + ResourceStrings.GetString(82438990) + Printer_MKI_Type + ResourceStrings.GetString(82438990) + Printer_MKI_Unit + ResourceStrings.GetString(82438990) + CStr(MKI_Level) + ResourceStrings.GetString(82438990) + MKI_Color)

                SaveSupplyLevel(_deviceName, _deviceSerial, Hr_Now, Printer_Model, Printer_SN, Printer_SNCode, Printer_MKI_Unit, MKI_Color, Printer_MKI_ID, Printer_BW_Capacity, Printer_MKI_Descr, MKI_Level)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Alertas
            Alertas = GetDeviceAlerts(host, community, brand)

            ' Eventos is filled through _deviceEvents using the serial code and counter read
            ' above. Any exception from this call, or from the GetDeviceAlerts call before it,
            ' falls outside the inner Try blocks.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, brand, Printer_SNCode, _deviceName, _deviceSerial, Printer_BW_Capacity)

            ' The XML is written before SaveInventoryReport, so a failure in WriteXMLData also skips the
            ' inventory record.
            Try
                WriteXMLData(host, community, brand, Printer_SN, Printer_Model, Printer_SNCode, Dt_Now)
                SaveInventoryReport(_deviceName, _deviceSerial, Dt_Now, Printer_SN, Printer_Model, Printer_SNCode, Printer_BW_InUse, Printer_DeviceStatus, Printer_StatusText, Printer_Alerts, Printer_SM_InUse, host, Printer_DeviceType, Hostname, Location)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SNMP failures reach this handler, and it adds host to the log. Lists already
            ' cleared at the start stay empty or partly filled.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
