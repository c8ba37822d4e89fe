Imports System.Net.Security

Imports SnmpSharpNet

Partial Public Class GetData

#Region "Private Method -- Getting SNMP Data"

    Private Sub PollPrinter52(IP As String, strCommu As String, Ver As String, flag As Boolean)
        Try
            Dim community As New OctetString(strCommu)
            Dim params As New AgentParameters(community)
            Dim oidStorageUnits As String = ResourceStrings.GetString(82439336)
            Dim oidStorageSize As String = ResourceStrings.GetString(82437233)
            Dim currentDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim currentTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim packet As Object
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case Ver.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    params.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    params.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    params.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim IPadd As New SnmpSharpNet.IpAddress(IP)
            Dim Target As New UdpTarget(CType(IPadd, Net.IPAddress), 161, 2000, 1)
            Dim requestPdu As New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347430))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347376))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347338))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347300))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                packet = Target.Request(requestPdu, params)
            Finally
                Target.Close()
            End Try
            Dim serialNumber As String = packet.Pdu.VbList(0).Value.ToString()
            Dim documentTag As String = ResourceStrings.GetString(82433515)
            Dim modelName As String = packet.Pdu.VbList(1).Value.ToString()
            Dim printerName As String = packet.Pdu.VbList(2).Value.ToString()

            Dim functionName As String = String.Empty
            Dim functionCode As String = packet.Pdu.VbList(3).Value.ToString()

            Select Case functionCode
                Case ResourceStrings.GetString(82437027)
                    functionName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    functionName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    functionName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    functionName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    functionName = ResourceStrings.GetString(82436943)
            End Select

            Dim statusId As String = packet.Pdu.VbList(4).Value.ToString()
            Dim statusText As String = packet.Pdu.VbList(5).Value.ToString()

            Dim markerText As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim markerColorant As String = HexToString(packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceTypeCode As Integer = packet.Pdu.VbList(8).Value.ToString()
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82436922) & deviceTypeCode)

            Try
                Dim InTcola As Integer = packet.Pdu.VbList(9).Value.ToString()
                Dim InTtotalDigital As Integer = packet.Pdu.VbList(10).Value.ToString()
                Dim intTotalImpressões As Integer = packet.Pdu.VbList(11).Value.ToString()

                Dim totalScanColor As Integer = QueryValueInt(IP, strCommu, Ver, ResourceStrings.GetString(82347338))
                Dim totalScanMono As Integer = QueryValueInt(IP, strCommu, Ver, ResourceStrings.GetString(82347300))
                Dim intTotalScans As Integer = totalScanMono + totalScanColor

                Dim intTotalFaxes As Integer = packet.Pdu.VbList(14).Value.ToString()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82437538) & InTtotalDigital)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82437526) & InTcola)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82437499) & intTotalImpressões)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82390642) & intTotalFaxes)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82437485) & intTotalScans)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82347720) & totalScanMono)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82347696) & totalScanColor)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                Dim supplyDescription As String = packet.Pdu.VbList(15).Value.ToString()
                Dim serialDoc As String = CStr(_dh.Spl_Serial_Doc)
                Dim supplyType As String = ResourceStrings.GetString(82392178)
                Dim tonerName As String = _dh.Toner
                Dim supplyLevel As Integer = CInt(packet.Pdu.VbList(16).Value.ToString())
                Dim colorName As String = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82438990) & deviceTypeCode & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, serialNumber, documentTag, statusId, _dh.Toner, _dh.Color_Black, supplyDescription, deviceTypeCode, CStr(_dh.Spl_Serial_Doc), supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                Dim cell As New ArrayList
                Dim ColLevel As New ArrayList
                cell.Clear()
                ColLevel.Clear()
                Dim client As New DeviceWebClient(Function(sender, certificate, chain, sslErrors) sslErrors = SslPolicyErrors.None OrElse (TypeOf sender Is Net.HttpWebRequest AndAlso String.Equals(DirectCast(sender, Net.HttpWebRequest).RequestUri.Host, IP, StringComparison.OrdinalIgnoreCase)))
                cell.AddRange(client.DownloadString(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                client.Dispose()
                For Each strItem In cell
                    If strItem.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then
                        Dim strFormate() As String = strItem.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        ColLevel.Add(CInt(CInt(strFormate(1)) / 1.6))
                    End If
                Next
                Dim Drive_Drum_Photoconductor As String = ResourceStrings.GetString(82347949)
                Dim Button_Pressed As String = String.Empty
                Dim Golden_Button As String = String.Empty
                Dim KS_1 As String = _dh.Drum_Photoconductor
                Dim KL_1 As Integer = ColLevel(ColLevel.Count - 2)
                Dim Cell_1 As String = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82438990) & deviceTypeCode & ResourceStrings.GetString(82438990) & Drive_Drum_Photoconductor & ResourceStrings.GetString(82438990) & Button_Pressed & ResourceStrings.GetString(82438990) & Golden_Button & ResourceStrings.GetString(82438990) & KS_1 & ResourceStrings.GetString(82438990) & KL_1 & ResourceStrings.GetString(82438990) & Cell_1)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, serialNumber, documentTag, statusId, KS_1, Cell_1, Drive_Drum_Photoconductor, deviceTypeCode, CStr(_dh.Spl_Serial_Doc), KL_1)

                Drive_Drum_Photoconductor = ResourceStrings.GetString(82397788)
                Button_Pressed = String.Empty
                Golden_Button = String.Empty
                KS_1 = _dh.Maintenance_Kit
                KL_1 = ColLevel(ColLevel.Count - 1)
                Cell_1 = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & currentDate & ResourceStrings.GetString(82438990) & statusId & ResourceStrings.GetString(82438990) & deviceTypeCode & ResourceStrings.GetString(82438990) & Drive_Drum_Photoconductor & ResourceStrings.GetString(82438990) & Button_Pressed & ResourceStrings.GetString(82438990) & Golden_Button & ResourceStrings.GetString(82438990) & KS_1 & ResourceStrings.GetString(82438990) & KL_1 & ResourceStrings.GetString(82438990) & Cell_1)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, serialNumber, documentTag, statusId, KS_1, Cell_1, Drive_Drum_Photoconductor, deviceTypeCode, CStr(_dh.Spl_Serial_Doc), KL_1)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(IP, strCommu, Ver)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, strCommu, Ver, statusId, _deviceName, _deviceSerial, deviceTypeCode)

            Try
                WriteXMLData(IP, strCommu, Ver, documentTag, serialNumber, statusId, currentDate)
                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, documentTag, serialNumber, statusId, statusText, printerName, functionName, markerText, markerColorant, IP, modelName, oidStorageUnits, oidStorageSize)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
