Imports System.ServiceProcess
Imports System.Management
Imports SnmpSharpNet
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Globalization

Partial Public Class GetData

    Private Sub PollDevice52(ByVal IP As String, ByVal Community As String, ByVal TypeSnmp As String, ByVal InkLevel As Boolean)

        Dim fName As String
        Dim pdu As Pdu
        Dim resp As Object
        Dim objInfoPrinter As String
        Dim TonerID As Integer
        Dim Status As String
        Dim fType As String
        Dim fStatus As String
        Dim fLevel As Integer
        Dim Capacity As Integer
        Dim Temp As Integer
        Dim arrItens As ArrayList

        Try

            Dim Comm As New OctetString(Community)
            ' Crie os parâmetros do agente e do alvo
            Dim aParam As New AgentParameters(Comm)

            'Inicializa as variaveis de protocolo
            Dim Protocol As String = ResourceStrings.GetString(82443000)
            Dim Agent_path As String = ResourceStrings.GetString(82437233)

            Dim DtGet As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim TimeGet As String = Format(Date.Now, ResourceStrings.GetString(82413824))


            _reportLines.Clear()

            'Parametro dinamico com a versão do SNMP
            Select Case TypeSnmp.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588) 'Objetos de Retorno Snmp V1
                    aParam.Version = SnmpVersion.Ver1
                    resp = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) 'Objetos de Retorno Snmp V2
                    aParam.Version = SnmpVersion.Ver2
                    resp = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) 'Objetos de Retorno Snmp V3
                    aParam.Version = SnmpVersion.Ver3
                    resp = New SnmpV3Packet()
            End Select

            ' Adress da impressora
            Dim IpAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IP)
            Dim target As UdpTarget = New UdpTarget(IpAddress, _
                                                    161, _
                                                    2000, _
                                                    1)

            ' Cria objeto Pdu para pedir valores

            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82396021))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))

            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                resp = target.Request(pdu, aParam)
            Finally
                target.Close()
            End Try


            Status = ""
            objInfoPrinter = resp.Pdu.VbList(7).Value.ToString

            Select Case objInfoPrinter
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            Capacity = CInt(resp.Pdu.VbList(8).Value.ToString)

            TonerID = 0
            Temp = 0
            Dim itensSnmp As Integer = 0

            fType = ResourceStrings.GetString(82391832)
            fStatus = resp.Pdu.VbList(0).Value.ToString()
            fName = resp.Pdu.VbList(1).Value.ToString()
            Dim fLevel1 As String = resp.Pdu.VbList(2).Value.ToString()
            Dim fLevel2 As String = resp.Pdu.VbList(3).Value.ToString()
            Dim fLevel3 As String = resp.Pdu.VbList(4).Value.ToString()
            Dim fLevel4 As String = resp.Pdu.VbList(5).Value.ToString()
            Dim fLevel5 As String = resp.Pdu.VbList(6).Value.ToString()

            Try
                Dim existsDir As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If existsDir Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim validation As RemoteCertificateValidationCallback = _
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) _
                        policyErrors = SslPolicyErrors.None OrElse _
                        (TypeOf sender Is HttpWebRequest AndAlso _
                         String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, IP, StringComparison.OrdinalIgnoreCase))
                Dim urlArquivoServidor As String = ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82396159)
                Dim localFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & fName
                Dim localDir As String = Path.GetDirectoryName(Path.GetFullPath(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & "_"))
                If Not String.Equals(Path.GetDirectoryName(Path.GetFullPath(localFile)), localDir, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException()
                End If
                Using objClient As New DeviceWebClient(validation)
                    objClient.DownloadFile(urlArquivoServidor, localFile)
                End Using

                Try
                arrItens = New ArrayList()
                arrItens.Clear()

                Dim ansi As Encoding = Encoding.GetEncoding((New CultureInfo(ResourceStrings.GetString(82396114))).TextInfo.ANSICodePage)
                Dim fsResponse As New StreamReader(localFile, ansi)
                While Not fsResponse.EndOfStream
                    arrItens.Add(fsResponse.ReadLine())
                End While

                fsResponse.Close()
                fsResponse.Dispose()

                If arrItens.Count > 1 Then

                    Dim Fields() As String = arrItens(1).ToString().Replace(ResourceStrings.GetString(82414433), "").Split(","c)
                    TonerID = CInt(Fields(9).Trim()) 'ID
                    Temp = CInt(Fields(8).Trim())
                    itensSnmp = CInt(Fields(40).Trim()) 'Quantidade de Itens Snmp
                    fLevel = CInt(Fields(10).Trim())

                    Dim fLevel11 As Integer = CInt(Fields(11).Trim())
                    Dim fLevel12 As Integer = CInt(Fields(12).Trim())
                    Dim fLevel13 As Integer = CInt(Fields(13).Trim())

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82438990) & Capacity & ResourceStrings.GetString(82396992) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Ink_Cartridge & ResourceStrings.GetString(82438990) & fLevel & ResourceStrings.GetString(82438990) & _dh.Color_Cyan)
                    SaveSupplyLevel(_deviceName, _deviceSerial, TimeGet, fStatus, fType, fName, _dh.Ink_Cartridge, _dh.Color_Cyan, ResourceStrings.GetString(82392465), Temp, String.Empty, fLevel)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82438990) & Capacity & ResourceStrings.GetString(82396979) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Ink_Cartridge & ResourceStrings.GetString(82438990) & fLevel11 & ResourceStrings.GetString(82438990) & _dh.Color_Magenta)
                    SaveSupplyLevel(_deviceName, _deviceSerial, TimeGet, fStatus, fType, fName, _dh.Ink_Cartridge, _dh.Color_Magenta, ResourceStrings.GetString(82392462), Temp, String.Empty, fLevel11)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82438990) & Capacity & ResourceStrings.GetString(82396967) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Ink_Cartridge & ResourceStrings.GetString(82438990) & fLevel12 & ResourceStrings.GetString(82438990) & _dh.Color_Yellow)
                    SaveSupplyLevel(_deviceName, _deviceSerial, TimeGet, fStatus, fType, fName, _dh.Ink_Cartridge, _dh.Color_Yellow, ResourceStrings.GetString(82392432), Temp, String.Empty, fLevel12)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82438990) & Capacity & ResourceStrings.GetString(82396936) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Ink_Cartridge & ResourceStrings.GetString(82438990) & fLevel13 & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                    SaveSupplyLevel(_deviceName, _deviceSerial, TimeGet, fStatus, fType, fName, _dh.Ink_Cartridge, _dh.Color_Black, ResourceStrings.GetString(82392481), Capacity, String.Empty, fLevel13)

                End If
                Finally
                Try
                    File.Delete(localFile)
                Catch
                End Try
                End Try
            Catch
            End Try

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DtGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82436922) & Capacity) '1
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DtGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82443894) & TonerID) '2
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DtGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82443870) & Temp) '3
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DtGet & ResourceStrings.GetString(82438990) & fName & ResourceStrings.GetString(82437485) & itensSnmp) '4'Quantidade Dados Snmp

            Alertas = GetDeviceAlerts(IP, Community, TypeSnmp)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, TypeSnmp, fName, _deviceName, _deviceSerial, Capacity)
            Try
                WriteXMLData(IP, Community, TypeSnmp, fType, fStatus, fName, DtGet)
                SaveInventoryReport(_deviceName, _deviceSerial, DtGet, fType, fStatus, fName, fLevel1, fLevel3, Status, fLevel4, fLevel5, IP, fLevel2, Protocol, Agent_path)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            'Mostra detalhes de exceção
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
