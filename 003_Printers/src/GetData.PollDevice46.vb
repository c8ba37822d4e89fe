Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Net.WebClient
Imports System.Security.Cryptography
Imports System.Text.Encoding
Imports System.Text
Imports System.Globalization
Imports System.Net.NetworkInformation
Imports SnmpSharpNet
Imports System.Management
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class GetData

    Private Sub PollDevice46(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal hrDevice As Boolean)
        Try
            Dim oPacket As Object
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim loAgentAddress As New OctetString(com)
            'Construct AgentParameters object.
            Dim loAP As New AgentParameters(loAgentAddress)
            Dim oid_Model_Name As String = ResourceStrings.GetString(82443000)
            Dim oid_Serial_Number As String = ResourceStrings.GetString(82437233)
            Dim subject_CurrentDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            Select Case ver.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    loAP.Version = SnmpVersion.Ver1
                    oPacket = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    loAP.Version = SnmpVersion.Ver2
                    oPacket = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    loAP.Version = SnmpVersion.Ver3
                    oPacket = New SnmpV3Packet
            End Select

            Dim loIpa As New SnmpSharpNet.IpAddress(ip)
            Dim loTarget As New UdpTarget(CType(loIpa, System.Net.IPAddress), 161, 2000, 1)

            Dim loPdu As New Pdu(PduType.Get)
            loPdu.VbList.Add(ResourceStrings.GetString(82412720))
            loPdu.VbList.Add(ResourceStrings.GetString(82392063))
            loPdu.VbList.Add(ResourceStrings.GetString(82392580))
            loPdu.VbList.Add(ResourceStrings.GetString(82391976))
            loPdu.VbList.Add(ResourceStrings.GetString(82439209))
            loPdu.VbList.Add(ResourceStrings.GetString(82397990))
            loPdu.VbList.Add(ResourceStrings.GetString(82398015))
            loPdu.VbList.Add(ResourceStrings.GetString(82436139))
            loPdu.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                oPacket = loTarget.Request(loPdu, loAP)
            Finally
                loTarget.Close()
            End Try

            Dim printer_status As String = String.Empty
            Select Case oPacket.Pdu.VbList(7).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    printer_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printer_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printer_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printer_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printer_status = ResourceStrings.GetString(82436943)
            End Select

            Dim count_black_white As Integer = CInt(oPacket.Pdu.VbList(8).Value.ToString())
            Dim count_copies As Integer = 0
            Dim count_fax As Integer = 0
            Dim deviceProfile As String = ResourceStrings.GetString(82391832)
            Dim descDevice As String = oPacket.Pdu.VbList(0).Value.ToString()
            Dim cpyFile As String = oPacket.Pdu.VbList(1).Value.ToString()
            Dim snmpValue2 As String = oPacket.Pdu.VbList(2).Value.ToString()
            Dim snmpValue3 As String = oPacket.Pdu.VbList(3).Value.ToString()
            Dim snmpValue4 As String = oPacket.Pdu.VbList(4).Value.ToString()
            Dim snmpValue5 As String = oPacket.Pdu.VbList(5).Value.ToString()
            Dim snmpValue6 As String = oPacket.Pdu.VbList(6).Value.ToString()

            Try
                If (Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False)) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim cpyPath As String = ReportFilePath(cpyFile)

                Dim objCopyFile As New DeviceWebClient(New System.Net.Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip)))
                objCopyFile.DownloadFile(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82396159), cpyPath)
                objCopyFile.Dispose()

                Dim listaArquivo As New ArrayList
                listaArquivo.Clear()

                'Open file and store the lines in the expected array list
                Dim cultura As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                Dim Leitor As New StreamReader(cpyPath, System.Text.Encoding.GetEncoding(cultura.TextInfo.ANSICodePage))

                Do While Not Leitor.EndOfStream
                    listaArquivo.Add(Leitor.ReadLine())
                Loop

                Leitor.Close()
                Leitor.Dispose()

                If listaArquivo.Count > 1 Then
                    Dim contador_maquinas As String() = listaArquivo(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    count_fax = CInt(contador_maquinas(11).Trim())
                    count_copies = CInt(contador_maquinas(10).Trim())
                    QueryTonerLevels(ip, com, ver, descDevice, cpyFile, count_black_white, count_copies)
                End If

                File.Delete(cpyPath)

            Catch ex As Exception
            End Try

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82436922) + CStr(count_black_white))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82443894) + CStr(count_fax))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82443870) + CStr(count_copies)) 'copies

            Me.Alertas = GetDeviceAlerts(ip, com, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, cpyFile, Me._deviceName, Me._deviceSerial, count_black_white)
            Try
                WriteXMLData(ip, com, ver, deviceProfile, descDevice, cpyFile, subject_CurrentDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, subject_CurrentDateTime, deviceProfile, descDevice, cpyFile, snmpValue2, snmpValue4, printer_status, snmpValue5, snmpValue6, ip, snmpValue3, oid_Model_Name, oid_Serial_Number)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub PollDeviceSafe(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal hrDevice As Boolean)
        Try
            Dim oPacket As Object
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim loAgentAddress As New OctetString(com)
            'Construct AgentParameters object.
            Dim loAP As New AgentParameters(loAgentAddress)
            Dim oid_Model_Name As String = ResourceStrings.GetString(82443000)
            Dim oid_Serial_Number As String = ResourceStrings.GetString(82437233)
            Dim subject_CurrentDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            Select Case ver.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    loAP.Version = SnmpVersion.Ver1
                    oPacket = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    loAP.Version = SnmpVersion.Ver2
                    oPacket = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    loAP.Version = SnmpVersion.Ver3
                    oPacket = New SnmpV3Packet
            End Select

            Dim loIpa As New SnmpSharpNet.IpAddress(ip)
            Dim loTarget As New UdpTarget(CType(loIpa, System.Net.IPAddress), 161, 2000, 1)

            Dim loPdu As New Pdu(PduType.Get)
            loPdu.VbList.Add(ResourceStrings.GetString(82412720))
            loPdu.VbList.Add(ResourceStrings.GetString(82392063))
            loPdu.VbList.Add(ResourceStrings.GetString(82392580))
            loPdu.VbList.Add(ResourceStrings.GetString(82391976))
            loPdu.VbList.Add(ResourceStrings.GetString(82439209))
            loPdu.VbList.Add(ResourceStrings.GetString(82397990))
            loPdu.VbList.Add(ResourceStrings.GetString(82398015))
            loPdu.VbList.Add(ResourceStrings.GetString(82436139))
            loPdu.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                oPacket = loTarget.Request(loPdu, loAP)
            Finally
                loTarget.Close()
            End Try

            Dim printer_status As String = String.Empty
            Select Case oPacket.Pdu.VbList(7).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    printer_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printer_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printer_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printer_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printer_status = ResourceStrings.GetString(82436943)
            End Select

            Dim count_black_white As Integer = CInt(oPacket.Pdu.VbList(8).Value.ToString())
            Dim count_copies As Integer = 0
            Dim count_fax As Integer = 0
            Dim deviceProfile As String = ResourceStrings.GetString(82391832)
            Dim descDevice As String = oPacket.Pdu.VbList(0).Value.ToString()
            Dim cpyFile As String = oPacket.Pdu.VbList(1).Value.ToString()
            Dim snmpValue2 As String = oPacket.Pdu.VbList(2).Value.ToString()
            Dim snmpValue3 As String = oPacket.Pdu.VbList(3).Value.ToString()
            Dim snmpValue4 As String = oPacket.Pdu.VbList(4).Value.ToString()
            Dim snmpValue5 As String = oPacket.Pdu.VbList(5).Value.ToString()
            Dim snmpValue6 As String = oPacket.Pdu.VbList(6).Value.ToString()

            Try
                If (Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False)) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim cpyPath As String = ReportFilePath(cpyFile)

                Dim objCopyFile As New DeviceWebClient(New System.Net.Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip)))
                objCopyFile.DownloadFile(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82396159), cpyPath)
                objCopyFile.Dispose()

                Dim listaArquivo As New ArrayList
                listaArquivo.Clear()

                'Open file and store the lines in the expected array list
                Dim cultura As New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                Dim Leitor As New StreamReader(cpyPath, System.Text.Encoding.GetEncoding(cultura.TextInfo.ANSICodePage))

                Do While Not Leitor.EndOfStream
                    listaArquivo.Add(Leitor.ReadLine())
                Loop

                Leitor.Close()
                Leitor.Dispose()

                If listaArquivo.Count > 1 Then
                    Dim contador_maquinas As String() = listaArquivo(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    count_fax = CInt(contador_maquinas(11).Trim())
                    count_copies = CInt(contador_maquinas(10).Trim())
                    QueryTonerLevels(ip, com, ver, descDevice, cpyFile, count_black_white, count_copies)
                End If

                Try
                    File.Delete(cpyPath)
                Catch exDelete As Exception
                End Try

            Catch ex As Exception
            End Try

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82436922) + CStr(count_black_white))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82443894) + CStr(count_fax))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + subject_CurrentDateTime + ResourceStrings.GetString(82438990) + cpyFile + ResourceStrings.GetString(82443870) + CStr(count_copies)) 'copies

            Me.Alertas = GetDeviceAlerts(ip, com, ver)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, cpyFile, Me._deviceName, Me._deviceSerial, count_black_white)
            Try
                WriteXMLData(ip, com, ver, deviceProfile, descDevice, cpyFile, subject_CurrentDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, subject_CurrentDateTime, deviceProfile, descDevice, cpyFile, snmpValue2, snmpValue4, printer_status, snmpValue5, snmpValue6, ip, snmpValue3, oid_Model_Name, oid_Serial_Number)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Function ReportFilePath(ByVal fileName As String) As String
        Dim basePath As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135)
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(basePath + "x"))
        Dim target As String = Path.GetFullPath(basePath + fileName)
        If Not String.Equals(Path.GetDirectoryName(target), folder, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentOutOfRangeException("fileName")
        End If
        Return target
    End Function

End Class
