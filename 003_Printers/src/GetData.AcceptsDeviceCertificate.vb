' Polls a printer for inventory and page counts. One routine reads seven SNMP values, including a
' page counter. The other reads six SNMP values and then downloads a counter page from the
' device's web server, parses it as XML and reports many counters. Both build AgentParameters from
' the community and version, send one Get through a UdpTarget and pick reply values by position.
' They map the raw status to a description, append lines to the shared _reportLines list, then
' pass the values to WriteXMLData and SaveInventoryReport. For the download, DeviceWebClient
' attaches a certificate check built on AcceptsDeviceCertificate to each request, so no
' process-wide setting changes.
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "HP"

    Private Shared Function AcceptsDeviceCertificate(ByVal sender As Object, ByVal errors As SslPolicyErrors, ByVal deviceHost As String) As Boolean
        If errors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return request IsNot Nothing AndAlso deviceHost IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, deviceHost.Trim, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A WebClient whose requests check the server certificate with the given callback, on
    ''' each request alone; the process-wide ServicePointManager callback is left as it is.
    ''' </summary>
    Private Class DeviceWebClient
        Inherits WebClient

        ''' <summary>
        ''' Callback copied onto every HTTP request this client creates; it is fixed for the
        ''' client's lifetime.
        ''' </summary>
        Private ReadOnly _validation As RemoteCertificateValidationCallback

        Public Sub New(ByVal validation As RemoteCertificateValidationCallback)
            _validation = validation
        End Sub

        ''' <summary>
        ''' Each request WebClient builds passes through here, so every download and redirect-free
        ''' call gets the callback. Requests that are not HttpWebRequest are returned unchanged,
        ''' without the check.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
            Dim request As WebRequest = MyBase.GetWebRequest(address)
            Dim httpRequest As HttpWebRequest = TryCast(request, HttpWebRequest)
            If httpRequest IsNot Nothing Then httpRequest.ServerCertificateValidationCallback = _validation
            Return request
        End Function
    End Class

    ''' <summary>
    ''' Consulta SNMP V1, V2c ou V3;
    ''' </summary>
    Private Sub QuerySnmpDevice4(ByVal ip As String, ByVal comunnity As String, ByVal versao As String, ByVal opcao As Boolean)
        ' Only SnmpException is caught by this outer Try. Any other failure outside the storage
        ' Try below, such as a non-numeric counter or a missing binding, leaves the method to the
        ' caller.
        Try
            Dim result As Object
            Dim p As Pdu
            Dim statusDesc, VbSerial, VbStatus As String
            Dim param As AgentParameters
            Dim dataHora, VbModel As String
            Dim counter As Integer
            Dim deviceType As String

            ' The community string becomes the OctetString credential carried by AgentParameters
            ' for v1 and v2c requests.
            Dim octets As New OctetString(comunnity)
            param = New AgentParameters(octets)
            Dim tipoConsulta As String = ResourceStrings.GetString(82439336)
            Dim origemConsulta As String = ResourceStrings.GetString(82437233)

            dataHora = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' Both shared lists are emptied so the lines added below belong to this poll alone.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed, so under the default binary compare
            ' only upper-case, trimmed resource values can match. If no case matches,
            ' param.Version keeps whatever AgentParameters set by default.
            Select Case versao.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    param.Version = SnmpVersion.Ver1
                    ' These packet objects are replaced by the return value of target.Request. The
                    ' lasting effect of this Select is the version written into param.
                    result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet

            End Select

            Dim ipaddress As New SnmpSharpNet.IpAddress(ip)
            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry. Failures
            ' the library reports surface as SnmpException and go to the outer Catch.
            Dim target As New UdpTarget(CType(ipaddress, System.Net.IPAddress), 161, 2000, 1)
            p = New Pdu(PduType.Get)
            ' The order of these seven adds fixes the reply indexes 0 to 6 read below. Inserting
            ' or reordering an entry shifts every value read by position.
            p.VbList.Add(ResourceStrings.GetString(82412720))
            p.VbList.Add(ResourceStrings.GetString(82391976))
            p.VbList.Add(ResourceStrings.GetString(82439209))
            p.VbList.Add(ResourceStrings.GetString(82436139))
            p.VbList.Add(ResourceStrings.GetString(82390088))
            p.VbList.Add(ResourceStrings.GetString(82370789))
            p.VbList.Add(ResourceStrings.GetString(82370678))

            Try
                result = target.Request(p, param)
            Finally
                ' Closing in Finally releases the UDP socket even when the request throws.
                target.Close()
            End Try

            ' Each value is read by three late-bound gets with member names from ResourceStrings;
            ' the middle get takes the binding index. Index 0 gives the model; 1 and 2 below give
            ' the system name and MAC text.
            VbModel = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceType = ResourceStrings.GetString(82433432)
            Dim VbSysName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim VbMacAddress As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusDesc = String.Empty
            VbStatus = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Maps the raw status text from index 3 to one of five descriptions. Any other value
            ' leaves statusDesc empty, and that empty text is what gets stored.
            Select Case VbStatus
                Case ResourceStrings.GetString(82437027)
                    statusDesc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDesc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDesc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDesc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDesc = ResourceStrings.GetString(82436943)
            End Select

            ' Index 4 is kept as plain text here, unlike the other routine, which hex-decodes its
            ' index 4.
            VbSerial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Five substrings are stripped from the index 5 text before HexToString receives it.
            Dim VbHexValue As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on non-numeric text, and that exception is not an SnmpException, so it
            ' escapes this method.
            counter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim extra1 As String = String.Empty
            Dim extra2 As String = String.Empty

            ' One report line per poll, built from device name, device serial, timestamp and SNMP
            ' serial, with the counter appended after a resource separator.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82436922) & counter)

            HP_TonerOnly_Black_SNMP(ip, comunnity, versao, _deviceName, _deviceSerial, VbModel, VbSerial, counter, 0)

            ' These two calls run outside the storage Try, so only an SnmpException from them is
            ' caught here.
            Alertas = GetDeviceAlerts(ip, comunnity, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunnity, versao, VbSerial, _deviceName, _deviceSerial, counter)

            ' Storage failures are logged to _errorLog and end the poll normally. If
            ' WriteXMLData throws, SaveInventoryReport does not run.
            Try

                WriteXMLData(ip, comunnity, versao, deviceType, VbModel, VbSerial, dataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, deviceType, VbModel, VbSerial, VbHexValue, VbMacAddress, statusDesc, extra1, extra2, ip, VbSysName, tipoConsulta, origemConsulta)

            Catch ex As Exception

                ' Separator lines frame a time-stamped entry, then GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch exSnmp As SnmpException

            ' The SNMP failure entry records the device address and the exception message between
            ' separators.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82374786))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Consulta SNMP V1, V2c ou V3 e contadores pela página da impressora;
    ''' </summary>
    Private Sub ReadDeviceSupplies3(ByVal ip As String, ByVal comunnity As String, ByVal versao As String, ByVal opcao As Boolean)
        ' Unlike QuerySnmpDevice4, this routine reports through _logger.TraceLog keyed by a prefix
        ' plus the IP, not through _errorLog. It clears only _reportLines.
        _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, ResourceStrings.GetString(82358185))

        Dim VbSerial, dataHora As String
        Dim doc As XmlDocument
        Dim result As Object
        Dim p As Pdu
        Dim statusDesc As String
        Dim pgMono As Integer
        Dim VbStatus As String
        Dim pgTotal As Integer
        Dim param As AgentParameters
        Dim VbModel As String
        Dim pgColor As Integer
        Dim deviceType As String
        Dim pgCopy As Integer
        Dim caminhoArquivo, VbSysName, VbMacAddress, VbHexValue As String
        Dim pgMono2, pgCopy2, pgColor2, pgCounter4, pgMono3 As Integer
        Dim webGet As WebClient
        Dim octets As OctetString
        Dim tipoConsulta, origemConsulta, dataHoraEvento As String
        Dim ipaddress As SnmpSharpNet.IpAddress
        Dim target As UdpTarget
        Dim html As String

        ' Only SnmpException is caught at this level. The reads before the inner Try are covered
        ' by nothing else, so other failures there reach the caller.
        Try

            octets = New OctetString(comunnity)
            param = New AgentParameters(octets)
            tipoConsulta = ResourceStrings.GetString(82443000)
            origemConsulta = ResourceStrings.GetString(82437233)

            dataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHoraEvento = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case versao.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)

                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet

            End Select

            ipaddress = New SnmpSharpNet.IpAddress(ip)
            target = New UdpTarget(CType(ipaddress, System.Net.IPAddress), 161, 2000, 1)
            p = New Pdu(PduType.Get)
            p.VbList.Add(ResourceStrings.GetString(82412720))
            p.VbList.Add(ResourceStrings.GetString(82391976))
            p.VbList.Add(ResourceStrings.GetString(82439209))
            p.VbList.Add(ResourceStrings.GetString(82436139))
            ' Only six bindings are requested here. Indexes 4 and 5 come from entries that differ
            ' from those in QuerySnmpDevice4.
            p.VbList.Add(ResourceStrings.GetString(82368311))
            p.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                result = target.Request(p, param)
            Finally
                target.Close()
            End Try

            VbModel = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceType = ResourceStrings.GetString(82433432)
            VbSysName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            VbMacAddress = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' In this routine the serial at index 4 is stripped of the same five substrings and
            ' hex-decoded, like the value at index 5.
            VbSerial = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            VbHexValue = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, VbModel)
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, deviceType)
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, VbSysName)
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, VbMacAddress)
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, VbSerial)
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, VbHexValue)

            statusDesc = String.Empty
            VbStatus = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Same five-way status mapping as in QuerySnmpDevice4; an unknown status leaves
            ' statusDesc empty.
            Select Case VbStatus
                Case ResourceStrings.GetString(82437027)
                    statusDesc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusDesc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusDesc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusDesc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusDesc = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, statusDesc)

            ' This Try catches every exception from the download, XML parsing and storage steps.
            ' It traces the message and returns, so a failure skips WriteXMLData and
            ' SaveInventoryReport.
            Try

                ' Counters are reset before the download; if parsing fails, none of these values
                ' is used.
                pgMono = 0
                pgCopy = 0
                pgColor = 0
                pgMono2 = 0
                pgCopy2 = 0
                pgColor2 = 0
                pgCounter4 = 0
                pgMono3 = 0

                ' Copied to a local so the lambda captures this device's address.
                ' The callback checks this client's requests alone.
                Dim deviceHost As String = ip
                ' The lambda ignores the certificate and chain and passes only sender, errors and
                ' the captured host to AcceptsDeviceCertificate.
                webGet = New DeviceWebClient(New RemoteCertificateValidationCallback(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors) AcceptsDeviceCertificate(sender, errors, deviceHost)))
                Try
                    ' The URL is a resource prefix, the device IP and a resource suffix. A
                    ' WebException here ends the poll through the inner Catch.
                    html = webGet.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))
                Finally
                    webGet.Dispose()
                End Try

                ' Ensures a folder under the application directory exists before the page is
                ' written to disk.
                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                ' The file name combines the application directory, the device IP and the current
                ' time in a resource format.
                caminhoArquivo = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & ip & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)

                Try
                ' The page is saved with two substrings removed and then reloaded as XML. With
                ' XmlResolver set to Nothing, no external DTD or entity is fetched. Load throws if
                ' the cleaned text is not well-formed XML.
                System.IO.File.WriteAllText(caminhoArquivo, html.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                doc = New XmlDocument()
                doc.XmlResolver = Nothing
                doc.Load(caminhoArquivo)

                ' Each counter walks a chain of SelectSingleNode calls. A missing node yields
                ' Nothing and a NullReferenceException, and non-numeric text makes CInt throw;
                ' both are caught by the inner Catch.
                pgMono = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                pgCopy = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                pgColor = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                pgTotal = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                ' For two device names, a mono count below the total is raised to the total.
                ' Example: pgMono 1200 and pgTotal 1500 give pgMono 1500, which is then reported
                ' and passed on.
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And pgMono < pgTotal Then
                    pgMono = pgTotal
                End If

                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And pgMono < pgTotal Then
                    pgMono = pgTotal
                End If

                ' Lines are appended as soon as each group is parsed. A failure in a later group
                ' leaves the earlier lines already in _reportLines.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82436922) & pgMono)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82443894) & pgCopy)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82443870) & pgColor)
                ' The fourth line reports the sum of colour and copy counts, for example 300 + 200
                ' = 500.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82443833) & (pgColor + pgCopy))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82371168) & pgTotal)

                pgMono2 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                pgCopy2 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                pgColor2 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82437526) & pgMono2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82407848) & pgCopy2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82407824) & pgColor2)

                ' pgCounter4 is read before pgMono3 but reported after it.
                pgCounter4 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                pgMono3 = CInt(doc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82437499) & pgMono3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & VbSerial & ResourceStrings.GetString(82437485) & pgCounter4)

                Finally
                    ' The temporary file is deleted whether parsing succeeded or not. File.Delete
                    ' does not throw when the file was never written.
                    System.IO.File.Delete(caminhoArquivo)
                End Try

                ' Runs only after all counters parsed, using pgMono after any raise to the total.
                ' If any of these three calls throws, the later ones do not run.
                HP_Ink_OfficeJet_MCYK_XML(ip, dataHoraEvento, VbModel, VbSerial, pgMono, pgColor)
                WriteXMLData(ip, comunnity, versao, deviceType, VbModel, VbSerial, dataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, deviceType, VbModel, VbSerial, VbHexValue, VbMacAddress, statusDesc, String.Empty, String.Empty, ip, VbSysName, tipoConsulta, origemConsulta)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, ResourceStrings.GetString(82371497) & ex.Message)

            End Try

        Catch exSnmp As SnmpException

            ' A failed SNMP request is traced with a resource message and the exception text.
            ' Nothing is written to _errorLog in this routine.
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82313872) & ip, exSnmp.Message)

        End Try
    End Sub

#End Region

End Class
