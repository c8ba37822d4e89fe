Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Globalization
Imports System.Text
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub PollAndLogDevice(ByVal ipImpressora As String, ByVal mascaraRede As String, ByVal versaoSNMP As String, ByVal windows2000 As Boolean)

        Try
            Dim version, deviceStatus, lastupdate, status, manufact, model As String
            Dim qtypages As Integer

            Dim deviceCategory As String = ResourceStrings.GetString(82443000)
            Dim deviceType As String = ResourceStrings.GetString(82439333)

            lastupdate = Format(Date.Now, ResourceStrings.GetString(82439080))
            Me._reportLines.Clear()

            ' Informacoes do equipamento
            ' ----------------------------------------
            manufact = ResourceStrings.GetString(82391832)
            model = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82386066))
            version = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82390088))
            Dim local As String = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82392673))
            Dim serialnumber As String = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82439233))
            Dim descr1 As String = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82442456))
            Dim descr2 As String = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82436163))
            Dim descr3 As String = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82436187))

            ' Status do equipamento
            ' ----------------------------------------
            deviceStatus = String.Empty
            status = Me.QueryValueText(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82442432))
            Select Case status
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Contadores
            ' ----------------------------------------
            qtypages = Me.QueryValueInt(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82439498))
            Dim qtycopies As Integer = Me.QueryValueInt(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82392781))
            Dim qtyscans As Integer = Me.QueryValueInt(ipImpressora, mascaraRede, versaoSNMP, ResourceStrings.GetString(82392361))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82436922) & qtypages)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82443894) & qtyscans)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82443870) & qtycopies)

            ' ---------------------------------------------------
            ' Recupera os alertas
            ' ---------------------------------------------------
            Me.Alertas = Me.GetDeviceAlerts(ipImpressora, mascaraRede, versaoSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ipImpressora, mascaraRede, versaoSNMP, version, Me._deviceName, Me._deviceSerial, qtypages)

            ' Cria arquivo para importacao
            Try
                Me.WriteXMLData(ipImpressora, mascaraRede, versaoSNMP, manufact, model, version, lastupdate)

                ' Check if record exists. If exists, updates, otherwise inserts.
                ' --------------------------------------------------------
                Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial,
                              lastupdate,
                              manufact,
                              model,
                              version,
                              local,
                              descr1,
                              deviceStatus,
                              descr2,
                              descr3,
                              ipImpressora,
                              serialnumber,
                              deviceCategory,
                              deviceType)

            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipImpressora)
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))

            Me.GravaLogError()
        End Try

    End Sub

    Private Sub ReadDeviceStatus2(ByVal ipImpressora As String, ByVal mascaraRede As String, ByVal versaoSNMP As String, ByVal windows2000 As Boolean)

        Dim pickupCount, reverseCount, maintenanceCount As Integer

        Try
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim version As String
            Dim retorno As Object
            Dim oids As Pdu
            Dim qtypages As Integer
            Dim lastupdate, deviceStatus As String
            Dim fields As String()
            Dim model, status As String
            Dim aparam As AgentParameters
            Dim lines As ArrayList
            Dim reader As StreamReader
            Dim tipo, collectDate, manufact As String
            Dim qtycopies, qtyscans As Integer
            Dim client As WebClient

            ' Parameters
            ' ----------------------------------------
            Dim community As New OctetString(mascaraRede)
            aparam = New AgentParameters(community)

            Dim deviceCategory As String = ResourceStrings.GetString(82443000)
            Dim deviceType As String = ResourceStrings.GetString(82437233)

            lastupdate = Format(Date.Now, ResourceStrings.GetString(82439080))
            Me._reportLines.Clear()

            tipo = versaoSNMP.ToUpper().Trim()
            Select Case tipo
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    retorno = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    retorno = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    retorno = New SnmpV3Packet

            End Select

            ' Monta obj de conexao SNMP
            ' ----------------------------------------
            Dim Target As New SnmpSharpNet.IpAddress(ipImpressora)
            Dim UDPTarget As New UdpTarget(CType(Target, System.Net.IPAddress), 161, 2000, 1)

            ' Cria Pacote SNMP
            oids = New Pdu(PduType.Get)
            oids.VbList.Add(ResourceStrings.GetString(82386066))
            oids.VbList.Add(ResourceStrings.GetString(82390088))
            oids.VbList.Add(ResourceStrings.GetString(82396110))
            oids.VbList.Add(ResourceStrings.GetString(82439233))
            oids.VbList.Add(ResourceStrings.GetString(82442456))
            oids.VbList.Add(ResourceStrings.GetString(82436163))
            oids.VbList.Add(ResourceStrings.GetString(82436187))
            oids.VbList.Add(ResourceStrings.GetString(82442432))

            ' Send Get Request
            Try
                retorno = UDPTarget.Request(oids, aparam)
            Finally
                UDPTarget.Close()
            End Try

            deviceStatus = String.Empty
            status = retorno.Pdu.VbList(7).Value.ToString()
            Select Case status
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select

            manufact = ResourceStrings.GetString(82391832)
            model = retorno.Pdu.VbList(0).Value.ToString()
            version = retorno.Pdu.VbList(1).Value.ToString()
            Dim local As String = retorno.Pdu.VbList(2).Value.ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82396061), String.Empty)
            Dim serialnumber As String = retorno.Pdu.VbList(3).Value.ToString()
            Dim descr1 As String = retorno.Pdu.VbList(4).Value.ToString()
            Dim descr2 As String = retorno.Pdu.VbList(5).Value.ToString()
            Dim descr3 As String = retorno.Pdu.VbList(6).Value.ToString()

            qtycopies = 0
            qtyscans = 0
            qtypages = 0

            Try
                Dim culture As CultureInfo

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                ' Relatorio de contadores do equipamento
                ' ----------------------------------------
                Dim deviceHost As String = ipImpressora
                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslErrors As SslPolicyErrors) As Boolean
                                                                              If sslErrors = SslPolicyErrors.None Then
                                                                                  Return True
                                                                              End If
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, deviceHost, StringComparison.OrdinalIgnoreCase)
                                                                          End Function

                Dim reportPrefix As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135)
                Dim reportFile As String = reportPrefix & version
                If Not IsInReportFolder(reportPrefix, reportFile) Then
                    Throw New IOException()
                End If

                client = New DeviceWebClient(validation)
                client.DownloadFile(ResourceStrings.GetString(82381403) & ipImpressora & ResourceStrings.GetString(82396159), reportFile)
                client.Dispose()

                lines = New ArrayList()
                lines.Clear()
                culture = New CultureInfo(ResourceStrings.GetString(82396114))
                reader = New StreamReader(reportFile, Encoding.GetEncoding(culture.TextInfo.ANSICodePage))

                While Not reader.EndOfStream
                    lines.Add(reader.ReadLine())
                End While

                reader.Close()
                reader.Dispose()

                If lines.Count > 1 Then
                    fields = lines(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(New Char() {","c})
                    qtycopies = CInt(fields(15).Trim())
                    qtyscans = CInt(fields(16).Trim())
                    qtypages = CInt(fields(17).Trim())
                    pickupCount = CInt(fields(10).Trim().Replace("."c, ","c))
                    reverseCount = CInt(fields(12).Trim().Replace("."c, ","c))
                    maintenanceCount = CInt(fields(14).Trim().Replace("."c, ","c))
                End If

                Try
                    File.Delete(reportFile)
                Catch ex As Exception
                End Try

                collectDate = Format(Date.Now, ResourceStrings.GetString(82413824))

                ' Pickup Roller
                Try
                    Dim supplyName As String = CStr(Me._dh.Pickup_Roller)
                    Dim supplyModel As String = String.Empty
                    Dim supplyPart As String = String.Empty
                    Dim supplyIndex As String = CStr(Me._dh.Pickup_Roller)
                    Dim supplyLevel As Integer = pickupCount
                    Dim supplyColor As String = Me._dh.Color_Na

                    Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82438990) & qtypages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyIndex & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                    Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, collectDate, model, ResourceStrings.GetString(82391832), version, supplyIndex, supplyColor, supplyName, qtypages, supplyModel, supplyLevel)
                Catch ex As Exception
                    Me._logger.TraceLog(ResourceStrings.GetString(82397075), ResourceStrings.GetString(82397051) & Me._dh.Pickup_Roller & ResourceStrings.GetString(82415561) & ex.Message)
                End Try

                ' Reverse Roller
                Try
                    Dim supplyName As String = CStr(Me._dh.Reverse_Roller)
                    Dim supplyModel As String = String.Empty
                    Dim supplyPart As String = String.Empty
                    Dim supplyIndex As String = CStr(Me._dh.Reverse_Roller)
                    Dim supplyLevel As Integer = reverseCount
                    Dim supplyColor As String = Me._dh.Color_Na

                    Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82438990) & qtypages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyIndex & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                    Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, collectDate, model, ResourceStrings.GetString(82391832), version, supplyIndex, supplyColor, supplyName, qtypages, supplyModel, supplyLevel)
                Catch ex As Exception
                    Me._logger.TraceLog(ResourceStrings.GetString(82397075), ResourceStrings.GetString(82397051) & Me._dh.Reverse_Roller & ResourceStrings.GetString(82415561) & ex.Message)
                End Try

                ' Scheduled Maintenance
                Try
                    Dim supplyName As String = CStr(Me._dh.Scheduled_Maintenance)
                    Dim supplyModel As String = String.Empty
                    Dim supplyPart As String = String.Empty
                    Dim supplyIndex As String = CStr(Me._dh.Scheduled_Maintenance)
                    Dim supplyLevel As Integer = maintenanceCount
                    Dim supplyColor As String = Me._dh.Color_Na

                    Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82438990) & qtypages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyModel & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyIndex & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                    Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, collectDate, model, ResourceStrings.GetString(82391832), version, supplyIndex, supplyColor, supplyName, qtypages, supplyModel, supplyLevel)
                Catch ex As Exception
                    Me._logger.TraceLog(ResourceStrings.GetString(82397075), ResourceStrings.GetString(82397051) & Me._dh.Scheduled_Maintenance & ResourceStrings.GetString(82415561) & ex.Message)
                End Try

            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipImpressora)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                Me.GravaLogError()
                Exit Sub
            End Try

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82437485) & qtypages)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82396042) & qtycopies)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & lastupdate & ResourceStrings.GetString(82438990) & version & ResourceStrings.GetString(82396042) & qtyscans)

            ' ---------------------------------------------------
            ' Recupera os alertas
            ' ---------------------------------------------------
            Me.Alertas = Me.GetDeviceAlerts(ipImpressora, mascaraRede, versaoSNMP)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ipImpressora, mascaraRede, versaoSNMP, version, Me._deviceName, Me._deviceSerial, qtypages)

            ' Cria arquivo para importacao
            Try
                Me.WriteXMLData(ipImpressora, mascaraRede, versaoSNMP, manufact, model, version, lastupdate)

                ' Check if record exists. If exists, updates, otherwise inserts.
                ' --------------------------------------------------------
                Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial,
                              lastupdate,
                              manufact,
                              model,
                              version,
                              local,
                              descr1,
                              deviceStatus,
                              descr2,
                              descr3,
                              ipImpressora,
                              serialnumber,
                              deviceCategory,
                              deviceType)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipImpressora)
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))

            Me.GravaLogError()
        End Try

    End Sub

    Private Shared Function IsInReportFolder(ByVal reportPrefix As String, ByVal reportFile As String) As Boolean
        Dim baseFolder As String = Path.GetDirectoryName(Path.GetFullPath(reportPrefix & "_"))
        Dim fileFolder As String = Path.GetDirectoryName(Path.GetFullPath(reportFile))
        Return String.Equals(baseFolder, fileFolder, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
