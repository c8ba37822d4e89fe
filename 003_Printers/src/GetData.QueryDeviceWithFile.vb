Imports System.IO
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Library

Partial Public Class GetData


  Private Sub QueryDeviceWithFile(IP As String, Community As String, snmpVersion As String, Sobrescrever As Boolean)

    Dim proxyArtia As Object

    Try

      Dim Versao As String
      Dim SerialNumber As String
      Dim TotalImpressoNeg As String
      Dim TotalImpressoCor As String
      Dim TotalDigitalizado As String
      Dim TotalCopias As String
      Dim TotalFax As String

      DeviceHomolog = ResourceStrings.GetString(82437252)

      Dim oct As New SnmpSharpNet.OctetString(Community)
      Dim agent As New SnmpSharpNet.AgentParameters(oct)

      Dim ServDesc As String = ResourceStrings.GetString(82443000)
      Dim version As String = ResourceStrings.GetString(82437233)

      Dim data As String = Format(Date.Now(), ResourceStrings.GetString(82439080))

      _reportLines.Clear()

      'Autenticação Versão SNMP
      Select Case snmpVersion.ToUpper.Trim
        Case ResourceStrings.GetString(82414588)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver1
          proxyArtia = New SnmpSharpNet.SnmpV1Packet()
        Case ResourceStrings.GetString(82414568)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver2
          proxyArtia = New SnmpSharpNet.SnmpV2Packet()
        Case ResourceStrings.GetString(82414564)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver3
          proxyArtia = New SnmpSharpNet.SnmpV3Packet()
      End Select

      Dim ipadd As New SnmpSharpNet.IpAddress(IP)
      Dim target As New SnmpSharpNet.UdpTarget(ipadd, 161, 2000, 1)

      Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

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
          proxyArtia = target.Request(pdu, agent)
      Finally
          target.Close()
      End Try

      Dim Status As String = String.Empty
      Dim stword = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

      Select Case stword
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

      Dim HomologNumb As Integer = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      Dim Reprovativos As Integer = 0
      Dim AprovAtivos As Integer = 0
      Dim StatusExistentes As String = ResourceStrings.GetString(82391832)

      Versao = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
      SerialNumber = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalImpressoNeg = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalImpressoCor = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalDigitalizado = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalCopias = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalFax = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

      Try
        If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
          Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
        End If

        Dim reportUri As New Uri(ResourceStrings.GetString(82381403) + IP + ResourceStrings.GetString(82396159))

        Dim certCallback As System.Net.Security.RemoteCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback( _
        Function(ByVal se As Object, _
        ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate, _
        ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, _
        ByVal Policy As System.Net.Security.SslPolicyErrors) _
          Policy = System.Net.Security.SslPolicyErrors.None OrElse _
          (TypeOf se Is HttpWebRequest AndAlso _
           String.Equals(DirectCast(se, HttpWebRequest).RequestUri.Host, reportUri.Host, StringComparison.OrdinalIgnoreCase)))

        Dim wc As New DeviceWebClient(certCallback)

        wc.DownloadFile(reportUri, My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) + SerialNumber)

        wc.Dispose()

        Dim slines As New ArrayList
        slines.Clear()

        Dim Culture As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))

        Dim rd As New StreamReader(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) + SerialNumber, Encoding.GetEncoding(Culture.TextInfo.ANSICodePage))

        While (rd.EndOfStream.Equals(False))
          slines.Add(rd.ReadLine)
        End While

        rd.Close()
        rd.Dispose()

        If slines.Count > 1 Then
          Dim words() As String
          words = slines.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
          AprovAtivos = CInt(words(13).Trim)
          Reprovativos = CInt(words(12).Trim)
          QueryTonerLevels(IP, Community, snmpVersion, Versao, SerialNumber, HomologNumb, Reprovativos)
        End If

        'Delete Resultados
        Try
          File.Delete(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) + SerialNumber)
        Catch
        End Try

      Catch
      End Try

      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82436922) & HomologNumb)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82443894) & AprovAtivos)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82443870) & Reprovativos)

      'Recupera Alertas do Equipamento
      Alertas = GetDeviceAlerts(IP, Community, snmpVersion)

      'Recupera Eventos do Equipamento
      Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, snmpVersion, SerialNumber, _deviceName, _deviceSerial, HomologNumb)

      Try

        'Cria novo arquivo XML para equipamento
        WriteXMLData(IP, Community, snmpVersion, StatusExistentes, Versao, SerialNumber, data)
        SaveInventoryReport(_deviceName, _deviceSerial, data, StatusExistentes, Versao, SerialNumber, TotalImpressoNeg, TotalDigitalizado, Status, TotalCopias, TotalFax, IP, TotalImpressoCor, ServDesc, version)

      Catch ex As Exception
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try
    Catch openE As SnmpSharpNet.SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + openE.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try

  End Sub

  Private Sub QueryDeviceSnmp3(IP As String, Community As String, snmpVersion As String, Sobrescrever As Boolean)

    Try

      Dim proxyArtia As Object

      Dim Versao As String
      Dim SerialNumber As String
      Dim NumeroFuncoes As String
      Dim TotalImpresso As String
      Dim TotalImpressoNeg As String
      Dim TotalImpressoEsc As String
      Dim TotalPapel As String
      Dim HomologNumb As Integer
      Dim TotalDigitalizadoNeg As Integer
      Dim TotalDigitalizadoEsc As Integer
      Dim TotalCopias As Integer
      Dim TotalCopiasNeg As Integer
      Dim TotalCopiasEsc As Integer

      Dim oct As New SnmpSharpNet.OctetString(Community)
      Dim agent As New SnmpSharpNet.AgentParameters(oct)

      Dim DeviceHomologNumb As String = ResourceStrings.GetString(82439336)
      Dim version As String = ResourceStrings.GetString(82437233)
      Dim data As String = Format(Date.Now(), ResourceStrings.GetString(82439080))

      _reportLines.Clear()

      'Autenticação Versão SNMP
      Select Case snmpVersion.ToUpper.Trim
        Case ResourceStrings.GetString(82414588)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver1
          proxyArtia = New SnmpSharpNet.SnmpV1Packet()
        Case ResourceStrings.GetString(82414568)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver2
          proxyArtia = New SnmpSharpNet.SnmpV2Packet()
        Case ResourceStrings.GetString(82414564)
          agent.Version = SnmpSharpNet.SnmpVersion.Ver3
          proxyArtia = New SnmpSharpNet.SnmpV3Packet()
      End Select

      Dim ipadd As New SnmpSharpNet.IpAddress(IP)
      Dim target As New SnmpSharpNet.UdpTarget(ipadd, 161, 2000, 1)

      Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

      pdu.VbList.Add(ResourceStrings.GetString(82386066))
      pdu.VbList.Add(ResourceStrings.GetString(82390088))
      pdu.VbList.Add(ResourceStrings.GetString(82399042))
      pdu.VbList.Add(ResourceStrings.GetString(82439233))
      pdu.VbList.Add(ResourceStrings.GetString(82439209))
      pdu.VbList.Add(ResourceStrings.GetString(82436187))
      pdu.VbList.Add(ResourceStrings.GetString(82436163))
      pdu.VbList.Add(ResourceStrings.GetString(82436139))
      pdu.VbList.Add(ResourceStrings.GetString(82439498))
      pdu.VbList.Add(ResourceStrings.GetString(82397360))
      pdu.VbList.Add(ResourceStrings.GetString(82397317))
      pdu.VbList.Add(ResourceStrings.GetString(82397270))
      pdu.VbList.Add(ResourceStrings.GetString(82397211))
      pdu.VbList.Add(ResourceStrings.GetString(82397679))

      Try
          proxyArtia = target.Request(pdu, agent)
      Finally
          target.Close()
      End Try

      Dim Status As String = String.Empty
      Dim stword = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

      Select Case stword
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

      Versao = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
      SerialNumber = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
      NumeroFuncoes = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalImpresso = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalImpressoNeg = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalImpressoEsc = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
      TotalPapel = CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
      HomologNumb = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      TotalDigitalizadoNeg = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      TotalDigitalizadoEsc = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      TotalCopias = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      TotalCopiasNeg = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
      TotalCopiasEsc = CInt(CallByName(CallByName(CallByName(proxyArtia, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)

      Dim StatusExistentes As String = ResourceStrings.GetString(82391832)

      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82436922) & HomologNumb)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82437538) & TotalDigitalizadoNeg)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82437526) & TotalDigitalizadoEsc)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82395262) & TotalCopias)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82399002) & TotalCopiasNeg)
      _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + SerialNumber + ResourceStrings.GetString(82398626) & TotalCopiasEsc)

      QueryPrinterStatus(IP, Community, snmpVersion)

      Try

        'Cria novo arquivo XML para equipamento
        WriteXMLData(IP, Community, snmpVersion, StatusExistentes, Versao, SerialNumber, data)
        SaveInventoryReport(_deviceName, _deviceSerial, data, StatusExistentes, Versao, SerialNumber, NumeroFuncoes, TotalImpressoNeg, Status, TotalPapel, TotalImpressoEsc, IP, TotalImpresso, DeviceHomologNumb, version)

      Catch ex As Exception
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try

      'Recupera Alertas do Equipamento
      Alertas = GetDeviceAlerts(IP, Community, snmpVersion)

      'Recupera Eventos do Equipamento
      Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, snmpVersion, SerialNumber, _deviceName, _deviceSerial, HomologNumb)

    Catch openE As SnmpSharpNet.SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82395235))
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
      _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + openE.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try

  End Sub


End Class
