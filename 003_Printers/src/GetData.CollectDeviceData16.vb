#Region "Imports"

Imports TorneRo.Resources.Phoenix.Services

Imports System.Data.SqlClient
Imports System.Text
Imports System.Net
Imports System.Net.Mail
Imports SnmpSharpNet


#End Region

Partial Public Class GetData

#Region "   Variables "

    ' Arreglos

    ' Alertas

#End Region

    Private Sub CollectDeviceData16(ByVal seg As String, ByVal community As String, ByVal ip As String, ByVal getserial As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379739))

            ' Seteo el tipo de modelo del dispositivo
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Borro los datos.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379712))

            Dim partes As String()
            Dim custId As String
            Dim fecha As String
            Dim counter1 As Integer

            Dim clientId As String = ResourceStrings.GetString(82433432)
            Dim deviceId As String = QueryValueText(seg, community, ip, ResourceStrings.GetString(82386066))
            custId = QueryValueText(seg, community, ip, ResourceStrings.GetString(82390088))

            Dim counter3 As Integer
            Dim fechaReemplazoToner As String
            Dim _SNMPFallback As String
            Dim respuesta As String
            Dim i1, i2, i3, i4, i5, i6, i7, i8, i9 As Integer
            Dim counter5, counter2, counter4, counter6, counter7, counter9, counter8, counter10, counter12, counter11 As Integer
            Dim wc As WebClient

            Dim _MAC_Adress As String = QueryValueText(seg, community, ip, ResourceStrings.GetString(82439233))
            Dim _Extra As String = QueryValueText(seg, community, ip, ResourceStrings.GetString(82442456))

            Dim _Black_Modelo As String = HexToString(QueryValueText(seg, community, ip, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _Black_Serial As String = HexToString(QueryValueText(seg, community, ip, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _ITK_PartNumber As String = HexToString(QueryValueText(seg, community, ip, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty))

            fecha = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fechaReemplazoToner = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim _CoverageOID As String = ResourceStrings.GetString(82443000)
            Dim _DeviceNameOID As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379679))

            ' Verifico protocolo SNMP
            _SNMPFallback = QueryValueText(seg, community, ip, ResourceStrings.GetString(82442432))

            Select Case _SNMPFallback
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379655))

            Try
                counter1 = 0
                counter2 = 0
                counter3 = 0
                counter4 = 0
                counter6 = 0
                counter5 = 0
                counter7 = 0
                counter9 = 0
                counter8 = 0
                counter10 = 0
                counter12 = 0
                counter11 = 0
                respuesta = String.Empty

                wc = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, seg))
                Try
                    respuesta = wc.DownloadString(ResourceStrings.GetString(82389888) & seg & ResourceStrings.GetString(82375531))
                Finally
                    wc.Dispose()
                End Try
                respuesta = respuesta.Replace("<"c, "|"c).Replace(">"c, "|"c)

                _logger.TraceLog(ResourceStrings.GetString(82420932), respuesta)

                partes = respuesta.Split("|"c)

                For i1 = 0 To partes.Count - 1
                    If partes(i1).ToString().Contains(ResourceStrings.GetString(82315144)) Then
                        counter5 = CInt(partes(i1 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82315132) & CStr(counter5))

                For i2 = 0 To partes.Count - 1
                    If partes(i2).ToString().Contains(ResourceStrings.GetString(82315117)) Then
                        counter6 = CInt(partes(i2 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i3 = 0 To partes.Count - 1
                    If partes(i3).ToString().Contains(ResourceStrings.GetString(82315098)) Then
                        counter4 = CInt(partes(i3 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i4 = 0 To partes.Count - 1
                    If partes(i4).ToString().Contains(ResourceStrings.GetString(82315083)) Then
                        counter8 = CInt(partes(i4 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i5 = 0 To partes.Count - 1
                    If partes(i5).ToString().Contains(ResourceStrings.GetString(82315071)) Then
                        counter9 = CInt(partes(i5 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i6 = 0 To partes.Count - 1
                    If partes(i6).ToString().Contains(ResourceStrings.GetString(82315052)) Then
                        counter7 = CInt(partes(i6 + 1).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i7 = 0 To partes.Count - 1
                    If partes(i7).ToString().Contains(ResourceStrings.GetString(82315037)) Then
                        Dim valor7 As String() = partes(i7 + 1).Split("."c)
                        counter2 = CInt(valor7(0).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i8 = 0 To partes.Count - 1
                    If partes(i8).ToString().Contains(ResourceStrings.GetString(82315010)) Then
                        Dim valor8 As String() = partes(i8 + 1).Split("."c)
                        counter3 = CInt(valor8(0).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                For i9 = 0 To partes.Count - 1
                    If partes(i9).ToString().Contains(ResourceStrings.GetString(82319604)) Then
                        Dim valor9 As String() = partes(i9 + 1).Split("."c)
                        counter1 = CInt(valor9(0).Replace(ResourceStrings.GetString(82438990), String.Empty))
                    End If
                Next

                counter10 = QueryValueInt(seg, community, ip, ResourceStrings.GetString(82439498))
                counter12 = QueryValueInt(seg, community, ip, ResourceStrings.GetString(82372784))
                counter11 = QueryValueInt(seg, community, ip, ResourceStrings.GetString(82372839))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82436922) & CStr(counter1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82443894) & CStr(counter2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82443870) & CStr(counter3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82380239) & CStr(counter4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82380222) & CStr(counter5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82380196) & CStr(counter6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82379870) & CStr(counter7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82380173) & CStr(counter8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82380147) & CStr(counter9))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82381431) & CStr(counter10))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82319590) & CStr(counter11))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & custId & ResourceStrings.GetString(82319553) & CStr(counter12))

                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, deviceId, clientId, _deviceSerial, custId)
                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, deviceId, clientId, _deviceSerial, custId)
                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, deviceId, clientId, _deviceSerial, custId)
                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, deviceId, clientId, _deviceSerial, custId)
                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Image_Transfer_Kit, _dh.Color_Na, deviceId, clientId, _deviceSerial, custId)
                StoreTonerPercent(seg, community, ip, fechaReemplazoToner, counter1, counter3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), String.Empty, _dh.Fuser, _dh.Color_Na, deviceId, clientId, _deviceSerial, custId)

                Alertas = GetDeviceAlerts(seg, community, ip)
                Eventos = _deviceEvents.GetDeviceAlerts(seg, community, ip, custId, _deviceName, _deviceSerial, counter1)

                WriteXMLData(seg, community, ip, clientId, deviceId, custId, fecha)

                SaveInventoryReport(_deviceName, _deviceSerial, fecha, clientId, deviceId, custId, _ITK_PartNumber, _Extra, String.Empty, _Black_Modelo.Replace(","c, "#"c), _Black_Serial.Replace(","c, "#"c), seg, _MAC_Adress.Replace(","c, "#"c), _CoverageOID, _DeviceNameOID)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82319531) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82420932), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

End Class
