Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice2(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal SSL As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, ResourceStrings.GetString(82358185))
        Try

            Dim serialNumber As String
            Dim result As Object
            Dim modelnumber As String
            Dim description As String
            Dim deviceType As String
            Dim date_ As String
            Dim batredatext As String
            Dim impCant As Integer
            Dim ideras As Integer
            Dim scanCant As Integer
            Dim si As Integer
            Dim copyCant As Integer
            Dim faxCant As Integer
            Dim estatus As String
            Dim lista2 As ArrayList
            Dim Community1 As New OctetString(community)
            Dim Agent As New AgentParameters(Community1)
            Dim ErrDev As String = ResourceStrings.GetString(82439336)
            Dim ErrorAdvice As String = ResourceStrings.GetString(82437233)

            Dim fecha As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim now As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            'Set SNMP version (0=v1,1=v2,3=v3)
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' Construct target
            Dim address As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            Dim target As UdpTarget = New UdpTarget(address, 161, 2000, 1)

            ' Build list of OIDs to request
            Dim pdu2 As Pdu = New Pdu(PduType.Get)
            pdu2.VbList.Add(ResourceStrings.GetString(82412720))
            pdu2.VbList.Add(ResourceStrings.GetString(82391976))
            pdu2.VbList.Add(ResourceStrings.GetString(82439209))
            pdu2.VbList.Add(ResourceStrings.GetString(82436139))
            pdu2.VbList.Add(ResourceStrings.GetString(82368311))
            pdu2.VbList.Add(ResourceStrings.GetString(82371372))
            pdu2.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                result = target.Request(pdu2, Agent)
            Finally
                target.Close()
            End Try
            description = result.VbList.Item(0).Value.ToString
            deviceType = ResourceStrings.GetString(82433432)
            modelnumber = result.VbList.Item(1).Value.ToString
            date_ = result.VbList.Item(2).Value.ToString
            serialNumber = HexToString(result.VbList.Item(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            batredatext = HexToString(result.VbList.Item(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, description)
            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, deviceType)
            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, modelnumber)
            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, date_)
            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, serialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82329180) + ip, batredatext)

            'obtener estatus del dispositivo
            Dim estatus1 As String = String.Empty
            estatus = result.VbList.Item(3).Value.ToString
            Select Case estatus
                Case ResourceStrings.GetString(82437027)
                    estatus1 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    estatus1 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    estatus1 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    estatus1 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    estatus1 = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, estatus1)
            Try
                ' obtener contador de impresiones, copias, escaneos, faxes
                impCant = 0
                ideras = 0
                scanCant = 0
                si = 0
                copyCant = 0
                faxCant = 0

                Dim value As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

                Dim deviceHost As String = ip.Trim()
                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors)
                                                                                       If sslPolicyErrors = SslPolicyErrors.None Then
                                                                                           Return True
                                                                                       End If
                                                                                       ' El certificado propio de la impresora solo se acepta para su propia dirección
                                                                                       Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                                       Return request IsNot Nothing AndAlso request.RequestUri IsNot Nothing AndAlso String.Equals(request.RequestUri.DnsSafeHost, deviceHost, StringComparison.OrdinalIgnoreCase)
                                                                                   End Function

                Dim webclient As New DeviceWebClient(validation)

                'Hacer consulta Web
                Dim consultaWeb As String

                consultaWeb = webclient.DownloadString(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82375531))

                consultaWeb = consultaWeb.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, consultaWeb)
                _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, ResourceStrings.GetString(82319628))

                lista2 = New ArrayList
                lista2.Clear()
                lista2.AddRange(consultaWeb.Split("|"c))

                For Each String1 As Object In lista2

                    _logger.TraceLog(ResourceStrings.GetString(82317813) & String1, consultaWeb)

                    ' Guardo el contador total
                    If String1.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                        Dim cantidad As String() = (String1.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))
                        impCant += CInt(cantidad(0).Trim())
                    End If
                    ' Guardo el Contador de escaneos
                    If String1.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                        Dim cantidad4 As String() = (String1.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))
                        scanCant += CInt(cantidad4(0).Trim())
                    End If

                    ' Guardo el Contador de Facsimile

                    If String1.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                        Dim cantidad5 As String() = (String1.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))

                        faxCant += CInt(cantidad5(0).Trim())
                    End If

                    ' Guardo el contador total de impresiones a color
                    If String1.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                        Dim cantidad2 As String() = (String1.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))
                        ideras += CInt(cantidad2(0).Trim())
                    End If
                    'guardo el contador total de copias
                    If String1.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                        Dim cantidad6 As String() = (String1.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))
                        copyCant += CInt(cantidad6(0).Trim())
                    End If
                    If String1.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                        Dim cantidad7 As String() = (String1.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty)).Split(ChrW(46))
                        si += CInt(cantidad7(0).Trim())
                    End If
                Next

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) & impCant)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) & scanCant)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) & ideras)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82380239) & copyCant)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) & si)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + fecha + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82381431) & value)

                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Drum_Photoconductor, _dh.Color_Black, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Developer, _dh.Color_Black, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), String.Empty, _dh.Belt, _dh.Color_Na, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), String.Empty, _dh.Waste_Toner, _dh.Color_Na, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)
                StoreTonerPercent(ip, community, version, now, impCant, 0, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Maintenance_Kit, _dh.Color_Na, description, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                WriteXMLData(ip, community, version, deviceType, description, serialNumber, fecha)

                SaveInventoryReport(_deviceName, _deviceSerial, fecha, deviceType, description, serialNumber, batredatext, date_, estatus1, String.Empty, String.Empty, ip, modelnumber, ErrDev, ErrorAdvice)

                'obtengo los eventos del dispositivo
                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serialNumber, _deviceName, _deviceSerial, impCant)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, ResourceStrings.GetString(82371497) + ex.Message)

            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82317813) + ip, ex.Message)

        End Try

    End Sub
End Class
