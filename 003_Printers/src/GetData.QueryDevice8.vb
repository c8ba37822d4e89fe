Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Get SNMP Printer "

    Private Sub QueryDevice8(ByVal _IP As String, ByVal _Comm As String, ByVal _Vers As String, ByVal _Doc As Boolean)

        Try

            Dim p As SnmpSharpNet.Pdu
            Dim response As Object

            Dim d As New OctetString(_Comm)
            Dim param As New AgentParameters(d)

            Dim Index1 As String = "1.3.6.1.2.1.43.8.2.1.14"
            Dim Index2 As String = "1.3.6.1.2.1.43.11.1.1.9"
            Dim dtm_sys As String = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            Dim tm_sys As String = Format(DateTime.Now, "HH:mm:ss")

            _reportLines.Clear()
            _detailLines.Clear()

            Select Case _Vers.ToUpper.Trim
                Case "1"
                    param.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "2"
                    param.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "3"
                    param.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim ipaddr As New SnmpSharpNet.IpAddress(_IP)
            Dim target As New UdpTarget(CType(ipaddr, System.Net.IPAddress), 161, 2000, 1)

            p = New Pdu(PduType.Get)

            p.VbList.Add(".1.3.6.1.2.1.4.20.1.1")
            p.VbList.Add(".1.3.6.1.2.1.2.2.1.6")
            p.VbList.Add(".1.3.6.1.2.1.43.5.1.1.16.1")
            p.VbList.Add(".1.3.6.1.2.1.43.5.1.1.17.1")
            p.VbList.Add(".1.3.6.1.2.1.25.2.1.3.1")
            p.VbList.Add(".1.3.6.1.2.1.43.9.2.1.4.1")
            p.VbList.Add(".1.3.6.1.2.1.1.6.0")
            p.VbList.Add(".1.3.6.1.2.1.1.5.0")
            p.VbList.Add(".1.3.6.1.2.1.2.2.1.2.1")
            p.VbList.Add(".1.3.6.1.4.1.1536.1.1.6.3.10.3.1.10")
            p.VbList.Add(".1.3.6.1.4.1.1536.1.1.6.3.10.3.1.12")
            p.VbList.Add(".1.3.6.1.4.1.1536.1.1.6.3.10.3.1.13")
            p.VbList.Add(".1.3.6.1.4.1.1536.1.1.6.3.10.3.1.14")

            Try
                response = target.Request(p, param)
            Finally
                target.Close()
            End Try

            Dim hrDeviceDescr As String = response.Pdu.VbList(0).Value.ToString
            Dim hrDeviceClass As String = ""
            Dim hrDeviceID As String = response.Pdu.VbList(1).Value.ToString
            Dim hrDeviceStatus As String = response.Pdu.VbList(2).Value.ToString
            Dim HrDeviceErrors As String = String.Empty

            Select Case response.Pdu.VbList(3).Value.ToString
                Case "1" : HrDeviceErrors = "Desconhecido"
                Case "2" : HrDeviceErrors = "Executando"
                Case "3" : HrDeviceErrors = "Aviso"
                Case "4" : HrDeviceErrors = "Parado"
                Case "5" : HrDeviceErrors = "Falha"
            End Select

            Dim hrPrinterStatus As String = response.Pdu.VbList(4).Value.ToString
            Dim hrPrinterDetectedErrorState As String = response.Pdu.VbList(5).Value.ToString
            Dim hrPrinterModel As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace("a00100", String.Empty))
            Dim hrPrinterName As String = HexToString(response.Pdu.VbList(7).Value.ToString.Replace("a00100", String.Empty))

            Dim hrDeviceType As Integer = CInt(response.Pdu.VbList(8).Value.ToString)
            Dim hrDevicePrinter As Integer = QueryValueInt(_IP, _Comm, _Vers, "")

            _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & dtm_sys & "|" & hrPrinterStatus & "|" & hrDeviceType)
            _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & dtm_sys & "|" & hrPrinterStatus & "|" & hrDevicePrinter)

            Try

                Dim hrPrinterAlert As String = response.Pdu.VbList(9).Value.ToString
                Dim hrPrinterClass As String = String.Empty
                Dim hrAlertColor As String = String.Empty
                Dim Toner As String = _dh.Toner
                Dim PaperSourceType As Integer = CInt(response.Pdu.VbList(10).Value.ToString)
                Dim ColorBlack As String = _dh.Color_Black

                _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & dtm_sys & "|" & hrPrinterStatus & "|" & hrDeviceType & "|" & hrPrinterAlert & "|" & hrPrinterClass & "|" & hrAlertColor & "|" & Toner & "|" & PaperSourceType & "|" & ColorBlack)


                SaveSupplyLevel(_deviceName, _
                                    _deviceSerial, _
                                    tm_sys, _
                                    hrDeviceDescr, _
                                    hrDeviceClass, _
                                    hrPrinterStatus, _
                                    _dh.Toner, _
                                    _dh.Color_Black, _
                                    hrPrinterAlert, _
                                    hrDeviceType, _
                                    _dh.Spl_Serial_Doc, _
                                    PaperSourceType _
                                    )


            Catch ex As Exception

                _errorLog.Add("----------------------------------------")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " SNMP Error")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & _IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("----------------------------------------")

                GravaLogError()

            End Try

            Try

                ' Trust the certificate of this device; validate all other hosts normally
                Dim certCallback As System.Net.Security.RemoteCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(CType(sender, HttpWebRequest).RequestUri.Host, _IP, StringComparison.OrdinalIgnoreCase))

                Dim thresholdList As New ArrayList
                Dim levelList As New ArrayList

                thresholdList.Clear()
                levelList.Clear()

                Dim wc As New DeviceWebClient(certCallback)

                thresholdList.AddRange(wc.DownloadString("https://" & _IP & "/index.page").Replace("<"c, "|"c).Replace(">"c, "|"c).Replace("data", String.Empty).Split("|"c))

                wc.Dispose()
                For Each s As Object In thresholdList
                    If s.ToString.ToLower.StartsWith("bar") Then

                        Dim refStr() As String = s.ToString.ToLower.Replace("width", "").Split("|"c)

                        levelList.Add(CInt(CInt(refStr(1)) / 1.6))

                    End If
                Next

                Dim PrinterAlert As String = "Unidade de Transferência de Imagem"
                Dim PrinterClass As String = String.Empty
                Dim AlertColor As String = String.Empty
                Dim Toner As String = _dh.Drum_Photoconductor
                Dim PaperSourceType As Integer = CInt(levelList(levelList.Count - 2))
                Dim ColorBlack As String = _dh.Color_Black

                _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & dtm_sys & "|" & hrPrinterStatus & "|" & hrDeviceType & "|" & PrinterAlert & "|" & PrinterClass & "|" & AlertColor & "|" & Toner & "|" & PaperSourceType & "|" & ColorBlack)

                SaveSupplyLevel(_deviceName, _
                                    _deviceSerial, _
                                    tm_sys, _
                                    hrDeviceDescr, _
                                    hrDeviceClass, _
                                    hrPrinterStatus, _
                                    Toner, _
                                    ColorBlack, _
                                    PrinterAlert, _
                                    hrDeviceType, _
                                    _dh.Spl_Serial_Doc, _
                                    PaperSourceType _
                                    )

                PrinterAlert = "Kit de Manutenção"
                PrinterClass = String.Empty
                AlertColor = String.Empty
                Toner = _dh.Maintenance_Kit
                PaperSourceType = CInt(levelList(levelList.Count - 1))
                ColorBlack = _dh.Color_Na

                _detailLines.Add(_deviceName & "|" & _deviceSerial & "|" & dtm_sys & "|" & hrPrinterStatus & "|" & hrDeviceType & "|" & PrinterAlert & "|" & PrinterClass & "|" & AlertColor & "|" & Toner & "|" & PaperSourceType & "|" & ColorBlack)

                SaveSupplyLevel(_deviceName, _
                                    _deviceSerial, _
                                    tm_sys, _
                                    hrDeviceDescr, _
                                    hrDeviceClass, _
                                    hrPrinterStatus, _
                                    Toner, _
                                    ColorBlack, _
                                    PrinterAlert, _
                                    hrDeviceType, _
                                    _dh.Spl_Serial_Doc, _
                                    PaperSourceType _
                                    )


            Catch ex As Exception
                _errorLog.Add("----------------------------------------")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " SNMP Error")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & _IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("----------------------------------------")

                GravaLogError()

            End Try

            Alertas = GetDeviceAlerts(_IP, _Comm, _Vers)
            Eventos = _deviceEvents.GetDeviceAlerts(_IP, _Comm, _Vers, _
                                                hrPrinterStatus, _
                                                _deviceName, _deviceSerial, hrDeviceType)

            Try

                WriteXMLData(_IP, _Comm, _Vers, hrDeviceClass, hrDeviceDescr, hrPrinterStatus, dtm_sys)
                SaveInventoryReport(_deviceName, _deviceSerial, dtm_sys, hrDeviceClass, hrDeviceDescr, hrPrinterStatus, _
                                     hrPrinterDetectedErrorState, hrDeviceStatus, HrDeviceErrors, hrPrinterModel, hrPrinterName, _IP, hrDeviceID, Index1, Index2)

            Catch ex As Exception
                _errorLog.Add("----------------------------------------")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " XML Error")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("----------------------------------------")

                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add("----------------------------------------")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " SNMP Exception")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & _IP)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") & " : " & ex.Message)
            _errorLog.Add("----------------------------------------")

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
