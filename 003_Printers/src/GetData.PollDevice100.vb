Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData

    Private Sub PollDevice100(ByVal _ip As String, ByVal _community As String, ByVal _versao As String, ByVal _check As Boolean)

        Try
            Dim obj As Object
            Dim rep As Pdu
            Dim model, datemeter As String
            Dim pagestot As Integer
            Dim errorLine As String
            Dim partLevels As ArrayList
            Dim status, message, code_par, partName, partKind As String
            Dim partLevel As Integer
            Dim partColor As String
            Dim datealerts As String
            Dim pageLines As ArrayList
            Dim partInfo1, partInfo2, tonerName As String
            Dim tonerLevel As Integer
            Dim client As WebClient
            Dim item As Object

            Dim community As New OctetString(_community)
            Dim aparam As New AgentParameters(community)
            Dim defaultText1 As String = ResourceStrings.GetString(82439336)
            Dim defaultText2 As String = ResourceStrings.GetString(82437233)

            datemeter = Format(Date.Now, ResourceStrings.GetString(82439080))
            datealerts = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()
            Select Case _versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    obj = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    obj = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    obj = New SnmpV3Packet
            End Select

            Dim ipadr As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(_ip)
            Dim target As New UdpTarget(ipadr, 161, 2000, 1)
            rep = New Pdu(PduType.[Get])
            rep.VbList.Add(ResourceStrings.GetString(82412720))
            rep.VbList.Add(ResourceStrings.GetString(82347510))
            rep.VbList.Add(ResourceStrings.GetString(82439209))
            rep.VbList.Add(ResourceStrings.GetString(82436139))
            rep.VbList.Add(ResourceStrings.GetString(82346057))
            rep.VbList.Add(ResourceStrings.GetString(82346028))
            rep.VbList.Add(ResourceStrings.GetString(82397990))
            rep.VbList.Add(ResourceStrings.GetString(82398015))
            rep.VbList.Add(ResourceStrings.GetString(82439184))
            rep.VbList.Add(ResourceStrings.GetString(82347468))
            rep.VbList.Add(ResourceStrings.GetString(82347430))
            rep.VbList.Add(ResourceStrings.GetString(82347376))
            rep.VbList.Add(ResourceStrings.GetString(82347338))
            rep.VbList.Add(ResourceStrings.GetString(82347300))
            rep.VbList.Add(ResourceStrings.GetString(82346611))
            rep.VbList.Add(ResourceStrings.GetString(82439468))
            rep.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                obj = target.Request(rep, aparam)
            Finally
                target.Close()
            End Try

            status = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            message = ResourceStrings.GetString(82433409)
            Dim nameprinter As String = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim label As String = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            errorLine = String.Empty
            code_par = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case code_par
                Case ResourceStrings.GetString(82437027)
                    errorLine = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    errorLine = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    errorLine = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    errorLine = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    errorLine = ResourceStrings.GetString(82436943)
            End Select
            model = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceInfo As String = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim infoText1 As String = HexToString(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim infoText2 As String = HexToString(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            pagestot = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                    & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & pagestot)

            Try
                Dim counter1 As Integer = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim counter2 As Integer = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim counter3 As Integer = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim counterSum As Integer = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) _
                        + CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim counter4 As Integer = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & counter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & counter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437499) & counter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & counter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & counterSum)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                tonerName = CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim tonerInfo1 As String = String.Empty
                Dim tonerInfo2 As String = String.Empty
                Dim tonerKind As String = _dh.Toner
                tonerLevel = CInt(CallByName(CallByName(CallByName(obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim tonerColor As String = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagestot _
                        & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerInfo1 _
                        & ResourceStrings.GetString(82438990) & tonerInfo2 & ResourceStrings.GetString(82438990) & tonerKind _
                        & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, datealerts, status, message, model, _dh.Toner, _dh.Color_Black, tonerName, pagestot, CStr(_dh.Spl_Serial_Doc), tonerLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                Dim printerHost As String = _ip
                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors) _
                        errors = SslPolicyErrors.None OrElse _
                        (TypeOf sender Is HttpWebRequest AndAlso _
                         String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.DnsSafeHost, printerHost, StringComparison.OrdinalIgnoreCase))
                pageLines = New ArrayList
                partLevels = New ArrayList
                pageLines.Clear()
                partLevels.Clear()
                client = New DeviceWebClient(validation)
                Try
                    pageLines.AddRange(client.DownloadString(ResourceStrings.GetString(82381403) & _ip & ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                Finally
                    client.Dispose()
                End Try
                For Each item In pageLines
                    If item.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then
                        Dim values As String() = item.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        partLevels.Add(CInt(CInt(values(1)) / 1.6))
                    End If
                Next

                partName = ResourceStrings.GetString(82347949)
                partInfo1 = String.Empty
                partInfo2 = String.Empty
                partKind = _dh.Drum_Photoconductor
                partLevel = CInt(partLevels(partLevels.Count - 2))
                partColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagestot _
                        & ResourceStrings.GetString(82438990) & partName & ResourceStrings.GetString(82438990) & partInfo1 _
                        & ResourceStrings.GetString(82438990) & partInfo2 & ResourceStrings.GetString(82438990) & partKind _
                        & ResourceStrings.GetString(82438990) & partLevel & ResourceStrings.GetString(82438990) & partColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, datealerts, status, message, model, partKind, partColor, partName, pagestot, CStr(_dh.Spl_Serial_Doc), partLevel)

                partName = ResourceStrings.GetString(82397788)
                partInfo1 = String.Empty
                partInfo2 = String.Empty
                partKind = _dh.Maintenance_Kit
                partLevel = CInt(partLevels(partLevels.Count - 1))
                partColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datemeter _
                        & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pagestot _
                        & ResourceStrings.GetString(82438990) & partName & ResourceStrings.GetString(82438990) & partInfo1 _
                        & ResourceStrings.GetString(82438990) & partInfo2 & ResourceStrings.GetString(82438990) & partKind _
                        & ResourceStrings.GetString(82438990) & partLevel & ResourceStrings.GetString(82438990) & partColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, datealerts, status, message, model, partKind, partColor, partName, pagestot, CStr(_dh.Spl_Serial_Doc), partLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(_ip, _community, _versao)
            Eventos = _deviceEvents.GetDeviceAlerts(_ip, _community, _versao, model, _deviceName, _deviceSerial, pagestot)

            Try
                WriteXMLData(_ip, _community, _versao, message, status, model, datemeter)
                SaveInventoryReport(_deviceName, _deviceSerial, datemeter, message, status, model, deviceInfo, label, errorLine, infoText1, infoText2, _ip, nameprinter, defaultText1, defaultText2)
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
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
