Imports System.IO
Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Collect Information routine region "

#Region " SNMP collection (legacy) "

    ''' <summary>
    ''' Collect the information about a device through SNMP and its exported CSV file
    ''' </summary>
    Private Sub CollectSnmpDataLegacy(ByVal ip As String, ByVal comunty As String, ByVal version As String, ByVal isblade As Boolean)

        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Build our community octet string
            Dim community As New OctetString(comunty)

            ' Build AgentParameters class
            Dim aparam As New AgentParameters(community)

            Dim tutorial_url As String = ResourceStrings.GetString(82443000)

            Dim manual_url As String = ResourceStrings.GetString(82437233)

            Dim datahoraleitura As String = Format(Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' Define SNMP packet as object, we will use polymorphism here
            ' so we don't have to worry about which type we will create - V1, V2
            ' or V3
            Dim incomingpacket As Object

            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    incomingpacket = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    incomingpacket = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    incomingpacket = New SnmpV3Packet()
            End Select

            'Construct target
            Dim agentAddress As New SnmpSharpNet.IpAddress(ip)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' Build a SNMP packet
            Dim packet As New Pdu(PduType.Get)
            packet.VbList.Add(ResourceStrings.GetString(82412720))
            packet.VbList.Add(ResourceStrings.GetString(82392063))
            packet.VbList.Add(ResourceStrings.GetString(82396021))
            packet.VbList.Add(ResourceStrings.GetString(82391976))
            packet.VbList.Add(ResourceStrings.GetString(82439209))
            packet.VbList.Add(ResourceStrings.GetString(82397990))
            packet.VbList.Add(ResourceStrings.GetString(82398015))
            packet.VbList.Add(ResourceStrings.GetString(82436139))
            packet.VbList.Add(ResourceStrings.GetString(82439184))

            'Send request and wait for response
            Try
                incomingpacket = target.Request(packet, aparam)
            Finally
                target.Close()
            End Try

            Dim estado_aa_cons As String = String.Empty

            Dim codigoErro As String = incomingpacket.Pdu.VbList(7).Value.ToString()

            Select Case codigoErro
                Case ResourceStrings.GetString(82437027)
                    estado_aa_cons = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    estado_aa_cons = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    estado_aa_cons = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    estado_aa_cons = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    estado_aa_cons = ResourceStrings.GetString(82436943)
            End Select

            Dim NumPagTotal As Integer = CInt(incomingpacket.Pdu.VbList(8).Value.ToString())

            Dim TonerCyan As Integer = 0

            Dim TonerBlack As Integer = 0

            Dim Name_Print As String = ResourceStrings.GetString(82391832)

            Dim SNDevice As String = incomingpacket.Pdu.VbList(0).Value.ToString()
            Dim Filename As String = incomingpacket.Pdu.VbList(1).Value.ToString()
            Dim Status As String = incomingpacket.Pdu.VbList(2).Value.ToString()
            Dim VersionDevice As String = incomingpacket.Pdu.VbList(3).Value.ToString()
            Dim ModeloDevice As String = incomingpacket.Pdu.VbList(4).Value.ToString()
            Dim SNSource As String = incomingpacket.Pdu.VbList(5).Value.ToString()
            Dim SNSourceName As String = incomingpacket.Pdu.VbList(6).Value.ToString()

            Try
                'Destino do arquivo
                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim arquivoLocal As String = GetDownloadFilePath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135), Filename)

                Using wClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip))

                    'Destino para o arquivo
                    wClient.DownloadFile(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82396159), arquivoLocal)
                End Using

                Dim Lista As New ArrayList()
                'Atribui variavel utilizada o objeto ArryList
                Lista.Clear()
                Dim CultureSrc As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

                Dim retorno As New StreamReader(arquivoLocal, System.Text.Encoding.GetEncoding(CultureSrc.TextInfo.ANSICodePage))
                'Percorre  o arquivo e salva as informações na variavel valores
                While Not retorno.EndOfStream
                    Lista.Add(retorno.ReadLine())
                End While
                'Fecha strema de leitura do arquivo
                retorno.Close()
                'Libera objeto
                retorno.Dispose()
                If Lista.Count > 1 Then

                    Dim linha() As String = Lista.Item(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)

                    TonerBlack = CInt(linha(11).Trim())
                    TonerCyan = CInt(linha(10).Trim())

                    QueryTonerLevels(ip, comunty, version, SNDevice, Filename, NumPagTotal, TonerCyan)

                End If

                Try

                    System.IO.File.Delete(arquivoLocal)

                Catch
                End Try

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82436922) + CStr(NumPagTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82443894) + CStr(TonerBlack))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82443870) + CStr(TonerCyan))

            Alertas = GetDeviceAlerts(ip, comunty, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunty, version, Filename, _deviceName, _deviceSerial, NumPagTotal)

            Try
                WriteXMLData(ip, comunty, version, Name_Print, SNDevice, Filename, datahoraleitura)

                SaveInventoryReport(_deviceName, _deviceSerial, datahoraleitura, Name_Print, SNDevice, Filename, Status, ModeloDevice, estado_aa_cons, SNSource, SNSourceName, ip, VersionDevice, tutorial_url, manual_url)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

#Region " SNMP collection "

    ''' <summary>
    ''' Collect the information about a device through SNMP and its exported CSV file
    ''' </summary>
    Private Sub CollectSnmpData2(ByVal ip As String, ByVal comunty As String, ByVal version As String, ByVal isblade As Boolean)

        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim incomingpacket As Object

            ' Build our community octet string
            Dim community As New OctetString(comunty)

            ' Build AgentParameters class
            Dim aparam As New AgentParameters(community)

            Dim tutorial_url As String = ResourceStrings.GetString(82443000)

            Dim manual_url As String = ResourceStrings.GetString(82437233)

            Dim datahoraleitura As String = Format(Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    incomingpacket = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    incomingpacket = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    incomingpacket = New SnmpV3Packet()
            End Select

            'Construct target
            Dim agentAddress As New SnmpSharpNet.IpAddress(ip)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' Build a SNMP packet
            Dim packet As New Pdu(PduType.Get)
            packet.VbList.Add(ResourceStrings.GetString(82386066))
            packet.VbList.Add(ResourceStrings.GetString(82390088))
            packet.VbList.Add(ResourceStrings.GetString(82396110))
            packet.VbList.Add(ResourceStrings.GetString(82439233))
            packet.VbList.Add(ResourceStrings.GetString(82442456))
            packet.VbList.Add(ResourceStrings.GetString(82436163))
            packet.VbList.Add(ResourceStrings.GetString(82436187))
            packet.VbList.Add(ResourceStrings.GetString(82442432))

            'Send request and wait for response
            Try
                incomingpacket = target.Request(packet, aparam)
            Finally
                target.Close()
            End Try

            Dim estado_aa_cons As String = String.Empty

            Dim codigoErro As String = incomingpacket.Pdu.VbList(7).Value.ToString()

            Select Case codigoErro
                Case ResourceStrings.GetString(82437027)
                    estado_aa_cons = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    estado_aa_cons = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    estado_aa_cons = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    estado_aa_cons = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    estado_aa_cons = ResourceStrings.GetString(82436943)
            End Select

            Dim Name_Print As String = ResourceStrings.GetString(82391832)

            Dim SNDevice As String = incomingpacket.Pdu.VbList(0).Value.ToString()
            Dim Filename As String = incomingpacket.Pdu.VbList(1).Value.ToString()
            Dim Status As String = incomingpacket.Pdu.VbList(2).Value.ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82396061), String.Empty)
            Dim VersionDevice As String = incomingpacket.Pdu.VbList(3).Value.ToString()
            Dim ModeloDevice As String = incomingpacket.Pdu.VbList(4).Value.ToString()
            Dim SNSource As String = incomingpacket.Pdu.VbList(5).Value.ToString()
            Dim SNSourceName As String = incomingpacket.Pdu.VbList(6).Value.ToString()

            Dim Contador1 As Integer = 0
            Dim Contador2 As Integer = 0
            Dim NumPagTotal As Integer = 0

            Try
                'Destino do arquivo
                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim arquivoLocal As String = GetDownloadFilePath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135), Filename)

                Using wClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip))

                    'Destino para o arquivo
                    wClient.DownloadFile(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82396159), arquivoLocal)
                End Using

                Dim Lista As New ArrayList()
                'Atribui variavel utilizada o objeto ArryList
                Lista.Clear()
                Dim CultureSrc As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

                Dim retorno As New StreamReader(arquivoLocal, System.Text.Encoding.GetEncoding(CultureSrc.TextInfo.ANSICodePage))
                'Percorre  o arquivo e salva as informações na variavel valores
                While Not retorno.EndOfStream
                    Lista.Add(retorno.ReadLine())
                End While
                'Fecha strema de leitura do arquivo
                retorno.Close()
                'Libera objeto
                retorno.Dispose()
                If Lista.Count > 1 Then

                    Dim linha() As String = Lista.Item(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)

                    Contador1 = CInt(linha(15).Trim())
                    Contador2 = CInt(linha(16).Trim())
                    NumPagTotal = CInt(linha(17).Trim())

                End If

                Try

                    System.IO.File.Delete(arquivoLocal)

                Catch
                End Try

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) Then
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82388268) + CStr(NumPagTotal))
            End If

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82437485) + CStr(NumPagTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82396042) + CStr(Contador1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datahoraleitura + ResourceStrings.GetString(82438990) + Filename + ResourceStrings.GetString(82396042) + CStr(Contador2))

            Alertas = GetDeviceAlerts(ip, comunty, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunty, version, Filename, _deviceName, _deviceSerial, NumPagTotal)

            Try
                WriteXMLData(ip, comunty, version, Name_Print, SNDevice, Filename, datahoraleitura)

                SaveInventoryReport(_deviceName, _deviceSerial, datahoraleitura, Name_Print, SNDevice, Filename, Status, ModeloDevice, estado_aa_cons, SNSource, SNSourceName, ip, VersionDevice, tutorial_url, manual_url)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

#End Region

    Private Shared Function GetDownloadFilePath(ByVal folder As String, ByVal fileName As String) As String
        Dim basePath As String = Path.GetFullPath(folder)
        Dim fullPath As String = Path.GetFullPath(folder + fileName)
        If fullPath.Length <= basePath.Length OrElse Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException()
        End If
        Dim rest As String = fullPath.Substring(basePath.Length)
        If rest.IndexOf(Path.DirectorySeparatorChar) >= 0 OrElse rest.IndexOf(Path.AltDirectorySeparatorChar) >= 0 Then
            Throw New IOException()
        End If
        Return fullPath
    End Function

End Class
