' Polls one networked device over SNMP with a single Get of fifteen variables, reads the reply by
' position, and turns it into counter lines in _reportLines and a supply line in _detailLines. The
' supply reading is stored through SaveSupplyLevel, and the inventory through WriteXMLData and
' SaveInventoryReport. Alerts and events for the device are fetched in between. It relies on
' shared state set elsewhere (_deviceName, _deviceSerial, _dh) and clears the two line lists on
' entry. Failures are written to _errorLog in four-line blocks, and GravaLogError runs after each
' block.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Security.Permissions
Imports SnmpSharpNet

Imports System.Management
Imports System.Security.Cryptography
Imports System.Text


Partial Public Class GetData


    ''' <summary>
    ''' DeviceCommunity becomes the community string sent with every request, and DeviceSNMPVersion
    ''' is matched after upper-casing and trimming.
    ''' </summary>
    Private Sub QueryDevice3(ByVal DeviceIP As String, ByVal DeviceCommunity As String, ByVal DeviceSNMPVersion As String, ByVal ForceRead As Boolean)

        Try

            Dim Response As Object, Response_pdu As Pdu

            Dim p_Identifier, p_Now, p_Status, p_Status_Code As String
            Dim d_Total_Pages_Prt As Integer
            Dim p_Model, p_Serial_Number As String

            ' Despite its name, this holds the community text, which Agent_Parameters then
            ' carries.
            Dim Target_Ip As OctetString = New OctetString(DeviceCommunity)
            Dim Agent_Parameters As AgentParameters = New AgentParameters(Target_Ip)

            Dim Machine_Name As String = ResourceStrings.GetString(82439336)
            Dim Machine_Key As String = ResourceStrings.GetString(82437233)

            ' Two separate clock reads in two formats: p_Now stamps report, detail and inventory
            ' lines, while p_Read goes only to SaveSupplyLevel.
            p_Now = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim p_Read As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Cleared first so the lines left after this call belong only to this device.
            _reportLines.Clear()

            _detailLines.Clear()

            ' If none of the three strings matches, no version is assigned here and
            ' Agent_Parameters keeps whatever its constructor set.
            Select Case DeviceSNMPVersion.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    Agent_Parameters.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    Agent_Parameters.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    Agent_Parameters.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet

            End Select

            Dim ipAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(DeviceIP)


            ' Sends to UDP port 161 with a 2000 ms timeout and one retry, after converting the
            ' library address type to System.Net.IPAddress.
            Dim peer As UdpTarget = New UdpTarget(CType(ipAddress, System.Net.IPAddress), 161, 2000, 1)

            ' One Get carries all fifteen variables. Later reads use VbList indexes, so inserting
            ' or reordering an Add shifts every field read below.
            Response_pdu = New Pdu(PduType.Get)

            Response_pdu.VbList.Add(ResourceStrings.GetString(82412720))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82326636))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82392063))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82329601))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82397990))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82439233))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82327039))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82326999))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82326957))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82326915))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82439468))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82439425))
            Response_pdu.VbList.Add(ResourceStrings.GetString(82439906))

            ' The Finally closes the socket even when Request throws, and an SnmpException then
            ' reaches the outer handler.
            Try
                Response = peer.Request(Response_pdu, Agent_Parameters)
            Finally
                peer.Close()
            End Try

            ' Index 0 is the first variable added above, and the reply keeps request order.
            p_Model = Response.Pdu.VbList(0).Value.ToString()

            ' The serial number is a looked-up string, not a value from the device reply.
            p_Serial_Number = ResourceStrings.GetString(82326873)

            Dim p_Name As String = Response.Pdu.VbList(1).Value.ToString()

            Dim p_Description As String = Response.Pdu.VbList(2).Value.ToString()

            p_Status = String.Empty

            p_Status_Code = Response.Pdu.VbList(3).Value.ToString()

            ' A status code matching none of the five cases leaves p_Status empty.
            Select Case p_Status_Code
                Case ResourceStrings.GetString(82437027)
                    p_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    p_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    p_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    p_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    p_Status = ResourceStrings.GetString(82436943)
            End Select

            p_Identifier = Response.Pdu.VbList(4).Value.ToString()

            Dim p_Host As String = Response.Pdu.VbList(5).Value.ToString()
            ' A looked-up substring is removed from each raw value before HexToString converts it.
            Dim p_Serial_Ali As String = HexToString(Response.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim p_Serial_Ali2 As String = HexToString(Response.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on non-numeric text. This is outside the inner Try, and the outer
            ' handler catches only SnmpException, so such an error propagates to the caller.
            d_Total_Pages_Prt = CInt(Response.Pdu.VbList(8).Value.ToString())
            Dim d_Total_Pages_Cpy As Integer = CInt(Response.Pdu.VbList(9).Value.ToString())
            Dim d_Total_Pages_Fax As Integer = CInt(Response.Pdu.VbList(10).Value.ToString())

            ' Two extra round trips whose results are added, for example 1200 + 300 = 1500. The
            ' second key is the same string requested at index 11 of the bulk Get.
            Dim p_Total_Pages As Integer = QueryValueInt(DeviceIP, DeviceCommunity, DeviceSNMPVersion, ResourceStrings.GetString(82331204)) + QueryValueInt(DeviceIP, DeviceCommunity, DeviceSNMPVersion, ResourceStrings.GetString(82326915))
            Dim d_Total_Pages_Prt_BW As Integer = QueryValueInt(DeviceIP, DeviceCommunity, DeviceSNMPVersion, ResourceStrings.GetString(82332384))
            Dim d_Total_Pages_Prt_CL As Integer = QueryValueInt(DeviceIP, DeviceCommunity, DeviceSNMPVersion, ResourceStrings.GetString(82332660))

            ' Each report line is name, serial, timestamp and identifier joined by one separator,
            ' then a label string and a counter. The three lines differ only in label and value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82436922) & d_Total_Pages_Prt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82437538) & d_Total_Pages_Cpy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82437526) & d_Total_Pages_Fax)

            ' The black-and-white and color counters are always queried above, but are reported
            ' only when _deviceName equals this exact string.
            Dim verifyHP As Boolean = _deviceName.Equals(ResourceStrings.GetString(82397102))

            If verifyHP Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82380239) & d_Total_Pages_Prt_BW)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82379870) & d_Total_Pages_Prt_CL)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82437485) & p_Total_Pages)

            ' Kept in its own Try so a failed supply read is logged and alerts, events and
            ' inventory still run.
            Try

                Dim p_Toner_Serial As String = Response.Pdu.VbList(12).Value.ToString()

                Dim p_Toner_CapTier As String = String.Empty
                Dim p_Toner_Level As String = String.Empty

                ' Both the toner and color fields come from _dh, not from the device.
                Dim p_Toner_Color As String = _dh.Toner

                Dim p_Toner_Max_Capacity As Integer = CInt(Response.Pdu.VbList(14).Value.ToString())
                Dim p_Toner_Qty As Integer = CInt(Response.Pdu.VbList(13).Value.ToString())

                ' Computed as VbList(14) / VbList(13) * 100 in floating point, then rounded by
                ' CInt. For example, 3000 / 12000 * 100 = 25. A zero at index 13 yields Infinity
                ' or NaN, and CInt then throws OverflowException, which lands in the Catch below.
                Dim p_Toner_Perc As Integer = CInt(CInt(Response.Pdu.VbList(14).Value.ToString()) / CInt(Response.Pdu.VbList(13).Value.ToString()) * 100)

                Dim p_Color As String = _dh.Color_Black

                ' CapTier and Level are still empty here, so those two fields are blank in the
                ' detail line.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & p_Now & ResourceStrings.GetString(82438990) & p_Identifier & ResourceStrings.GetString(82438990) & d_Total_Pages_Prt & ResourceStrings.GetString(82438990) & p_Toner_Serial & ResourceStrings.GetString(82438990) & p_Toner_CapTier & ResourceStrings.GetString(82438990) & p_Toner_Level & ResourceStrings.GetString(82438990) & p_Toner_Color & ResourceStrings.GetString(82438990) & p_Toner_Perc & ResourceStrings.GetString(82438990) & p_Color)

                ' p_Read is passed here instead of p_Now, so the stored reading uses the second
                ' timestamp format.
                SaveSupplyLevel(_deviceName, _deviceSerial, p_Read, p_Model, p_Serial_Number, p_Identifier, p_Toner_Color, p_Color, p_Toner_Serial, d_Total_Pages_Prt, p_Toner_CapTier, p_Toner_Perc)

            Catch ex As Exception

                ' Log block layout: separator line, timestamped context text, timestamped
                ' exception message, separator. GravaLogError is called right after.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Runs whether or not the supply block failed. The event call also receives the
            ' identifier, device name, serial and print counter.
            Alertas = GetDeviceAlerts(DeviceIP, DeviceCommunity, DeviceSNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, DeviceCommunity, DeviceSNMPVersion, p_Identifier, _deviceName, _deviceSerial, d_Total_Pages_Prt)

            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped for this reading.
                Call WriteXMLData(DeviceIP, DeviceCommunity, DeviceSNMPVersion, p_Serial_Number, p_Model, p_Identifier, p_Now)
                ' Machine_Name and Machine_Key come unchanged from the lookups at the start of the
                ' method.
                SaveInventoryReport(_deviceName, _deviceSerial, p_Now, p_Serial_Number, p_Model, p_Identifier, p_Host, p_Description, p_Status, p_Serial_Ali, p_Serial_Ali2, DeviceIP, p_Name, Machine_Name, Machine_Key)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch Pex As SnmpException

            ' Only SnmpException is handled at this level, such as one thrown by peer.Request.
            ' This block also records DeviceIP so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Pex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
