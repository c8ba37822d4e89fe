Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Net.Mail
Imports TorneRo.Resources.Library
Imports System.IO
Imports System.Net
Imports SnmpSharpNet
Imports System.Data.OleDb
Imports System.Management


Partial Public Class GetData


#Region "Modelos"

#Region "CANON"

    Private Sub ReadSnmpSample(ByVal Endereco As String, ByVal Comunnity As String, ByVal SnmpVer As String, ByVal CounterAddress As String, ByVal CopyColoridoAddress As Integer, ByVal CopyPretoBrancoAddress As Integer, ByVal GetNext_Sub As String, ByVal GetNext_On As String, ByVal GetNext_Add As String, ByVal GetNext_Title As String, ByVal PrinterName As String, ByVal PrinterType As String, ByVal IP As String, ByVal SerialNumber As String, ByVal PrinterPackID As String)
        Try

            Dim vpdu As Object
            Dim agent As AgentParameters
            Dim target As UdpTarget
            Dim requestPdu As Pdu
            Dim oid As New OctetString(Comunnity)
            agent = New AgentParameters(oid)
            Dim ResultString As String
            Dim CounterAddress_Local As String
            Dim SnmpVer_Upper As String
            CounterAddress_Local = CounterAddress
            SnmpVer_Upper = SnmpVer.ToUpper.Trim
            Select Case SnmpVer_Upper
                Case "V1"
                    agent.Version = SnmpVersion.Ver1
                    vpdu = New SnmpV1Packet()
                Case "V2"
                    agent.Version = SnmpVersion.Ver2
                    vpdu = New SnmpV2Packet()
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    vpdu = New SnmpV3Packet()
            End Select
            Dim gPacote As SnmpSharpNet.IpAddress
            gPacote = New SnmpSharpNet.IpAddress(Endereco)
            target = New UdpTarget(CType(gPacote, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(GetNext_Sub)
            requestPdu.VbList.Add(GetNext_On)
            requestPdu.VbList.Add(GetNext_Add)
            Try
                vpdu = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try
            Dim ColorCopy As Boolean = (PrinterName.Equals(_dh.Color_Black) Or PrinterName.Equals(_dh.Color_Black_K2) Or PrinterName.Equals(_dh.Color_Na))
            Dim PrintCounter As Int32
            If ColorCopy Then
                PrintCounter = CopyColoridoAddress
            Else
                PrintCounter = CopyPretoBrancoAddress
            End If
            ResultString = String.Empty
            Try
                ResultString = vpdu.Pdu.VbList(0).Value.ToString
                Dim final As String = String.Empty

                Dim PrintSize As String = String.Empty
                Dim PrintSize_On As String = GetNext_Title
                Dim PrintSize_String As String = PrinterName
                Dim ResultTotalCount2 As Integer = CInt(vpdu.Pdu.VbList(2).Value.ToString) / CInt(vpdu.Pdu.VbList(1).Value.ToString) * 100

                _detailLines.Add(_deviceName & ";" & SerialNumber & ";" & CounterAddress_Local & ";" & PrinterPackID & ";" & PrintCounter & ";" & ResultString & ";" & PrintSize & ";" & final & ";" & PrintSize_On & ";" & ResultTotalCount2 & ";" & PrintSize_String)
                SaveSupplyLevel(_deviceName, SerialNumber, CounterAddress_Local, PrinterType, IP, PrinterPackID, PrintSize_On, PrintSize_String, ResultString, PrintCounter, PrintSize, ResultTotalCount2)
            Catch ex As Exception
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Caractere: " & ResultString & " - " & PrinterName)

                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Tipo: " & PrinterType & " - " & PrinterPackID)
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, ex.Message)
            End Try
        Catch snmpex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SNMP", vbTab & snmpex.Message)
        End Try
    End Sub

    Private Sub ReadSnmpSampleDirect(ByVal Endereco As String, ByVal Comunnity As String, ByVal SnmpVer As String, ByVal CounterAddress As String, ByVal CopyColoridoAddress As Integer, ByVal CopyPretoBrancoAddress As Integer, ByVal GetNext_Sub As String, ByVal GetNext_On As String, ByVal GetNext_Add As String, ByVal GetNext_Title As String, ByVal PrinterName As String, ByVal PrinterType As String, ByVal IP As String, ByVal SerialNumber As String, ByVal PrinterPackID As String)
        Try

            Dim vpdu As Object
            Dim agent As AgentParameters
            Dim target As UdpTarget
            Dim requestPdu As Pdu
            Dim oid As New OctetString(Comunnity)
            agent = New AgentParameters(oid)
            Dim ResultString As String
            Dim CounterAddress_Local As String
            Dim SnmpVer_Upper As String
            CounterAddress_Local = CounterAddress
            SnmpVer_Upper = SnmpVer.ToUpper.Trim
            Select Case SnmpVer_Upper
                Case "V1"
                    agent.Version = SnmpVersion.Ver1
                    vpdu = New SnmpV1Packet()
                Case "V2"
                    agent.Version = SnmpVersion.Ver2
                    vpdu = New SnmpV2Packet()
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    vpdu = New SnmpV3Packet()
            End Select
            Dim gPacote As SnmpSharpNet.IpAddress
            gPacote = New SnmpSharpNet.IpAddress(Endereco)
            target = New UdpTarget(CType(gPacote, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(GetNext_Sub)
            requestPdu.VbList.Add(GetNext_On)
            requestPdu.VbList.Add(GetNext_Add)
            Try
                vpdu = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try
            Dim ColorCopy As Boolean = (PrinterName.Equals(_dh.Color_Black) Or PrinterName.Equals(_dh.Color_Black_K2) Or PrinterName.Equals(_dh.Color_Na))
            Dim PrintCounter As Int32
            If ColorCopy Then
                PrintCounter = CopyColoridoAddress
            Else
                PrintCounter = CopyPretoBrancoAddress
            End If
            ResultString = String.Empty
            Try
                ResultString = vpdu.Pdu.VbList(0).Value.ToString
                Dim final As String = String.Empty

                Dim PrintSize As String = String.Empty
                Dim PrintSize_On As String = GetNext_Title
                Dim PrintSize_String As String = PrinterName
                Dim ResultTotalCount2 As Integer = vpdu.Pdu.VbList(2).Value.ToString

                _detailLines.Add(_deviceName & ";" & SerialNumber & ";" & CounterAddress_Local & ";" & PrinterPackID & ";" & PrintCounter & ";" & ResultString & ";" & PrintSize & ";" & final & ";" & PrintSize_On & ";" & ResultTotalCount2 & ";" & PrintSize_String)
                SaveSupplyLevel(_deviceName, SerialNumber, CounterAddress_Local, PrinterType, IP, PrinterPackID, PrintSize_On, PrintSize_String, ResultString, PrintCounter, PrintSize, ResultTotalCount2)
            Catch ex As Exception
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Caractere: " & ResultString & " - " & PrinterName)

                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Tipo: " & PrinterType & " - " & PrinterPackID)
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, ex.Message)
            End Try
        Catch snmpex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SNMP", vbTab & snmpex.Message)
        End Try
    End Sub


    Function CanonWebCounter_XML(ByVal Endereco As String)
        Try
            Dim request As HttpWebRequest
            Dim response As HttpWebResponse
            Dim streamDados As Stream
            Dim streamResponse As Stream
            Dim dadosEnviar As Byte()

            Dim cookieValue As String = String.Empty
            Dim textoCounter As String = String.Empty
            Dim textoPagina As String

            Dim certCallback As System.Net.Security.RemoteCertificateValidationCallback = Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, Endereco)
            request = WebRequest.Create("https://" & Endereco & "/UI/Pages/Device/System/DevicePowerSettingPage.html")
            request.ServerCertificateValidationCallback = certCallback
            '  Configurações para evitar redirecionamento
            request.MaximumAutomaticRedirections = 4
            request.MaximumResponseHeadersLength = 4
            request.Credentials = CredentialCache.DefaultCredentials


            request.CookieContainer = New CookieContainer()
            response = CType(request.GetResponse(), HttpWebResponse)
            Try
            '  Define o stream com os dados de resposta
            Dim srResponse As Stream = response.GetResponseStream()

            Dim reader As New StreamReader(srResponse, System.Text.Encoding.UTF8)
            Dim textoHTML As String = reader.ReadToEnd()

            textoHTML = textoHTML.Replace("<"c, "|"c).Replace(">"c, "|"c)

            Dim arrayHTML As String()

            arrayHTML = textoHTML.Split("|"c)

            For ym = 0 To arrayHTML.Count - 1
                If arrayHTML(ym).Contains("xmlToken") Then
                    Dim temp As String() = arrayHTML(ym).ToString.Split(New String() {"value="""}, StringSplitOptions.None)
                    textoCounter = temp(temp.Count - 1).Split(""""c)(0)
                End If
            Next
            reader.Close()

            For Each cook As Cookie In response.Cookies
                If cook.Name.Equals("c9923d074f5032977c0a5b118418fd9bbe8f8016c70abc6c9022c5acf0839d6d") Then
                    cookieValue = cook.Value
                End If
            Next


            Finally
                ' Feche o objeto Response.
                response.Close()
            End Try

            ' Crie a solicitação WebRequest.
            request = WebRequest.Create("https://" & Endereco & "/UI/Pages/AdvancedSettings/Maintenance/RemoteUI/ContactMessage.LogDetails.html")
            request.ServerCertificateValidationCallback = certCallback

            '  Dados a enviar
            dadosEnviar = System.Text.Encoding.ASCII.GetBytes("xmlToken=" & textoCounter)

            request.ContentType = "application/x-www-form-urlencoded"
            request.Accept = "application/xml, text/xml, */*; q=0.01"
            '  Montar o cabeçalho
            request.Headers("Cookie") = "c9923d074f5032977c0a5b118418fd9bbe8f8016c70abc6c9022c5acf0839d6d" & "=" & cookieValue
            '  Número de bytes dentro do corpo da requisição
            request.ContentLength = dadosEnviar.Length
            '  Método utilizado para enviar e receber dados
            request.Method = "POST"
            '  Recebe o stream para inserir os dados a serem enviados
            streamDados = request.GetRequestStream()
            '  Coloca os dados dentro do stream
            streamDados.Write(dadosEnviar, 0, dadosEnviar.Length)
            '  Fecha a stream de dados
            streamDados.Close()

            '  Obtém o objeto Response associado à requisição.
            response = CType(request.GetResponse(), HttpWebResponse)

            '  Obtém os dados de resposta do stream associado
            textoPagina = String.Empty
            '  Verifica sem houve retorno
            If response.StatusCode = HttpStatusCode.OK Then
                '  Define o stream com os dados de resposta
                streamResponse = response.GetResponseStream()
                '  Converte os dados do stream para String
                textoPagina = New StreamReader(streamResponse).ReadToEnd()
                '  Fecha a stream
                streamResponse.Close()
            End If

            '  Fecha o objeto Response
            response.Close()

            Return textoPagina
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    Function CanonWebCounter_Page(ByVal Endereco As String)
        Try
            Dim request As HttpWebRequest
            Dim response As HttpWebResponse
            Dim streamDados As Stream
            Dim streamResponse As Stream
            Dim dadosEnviar As Byte()

            Dim cookieValue As String = String.Empty
            Dim textoCounter As String = String.Empty
            Dim textoPagina As String

            Dim certCallback As System.Net.Security.RemoteCertificateValidationCallback = Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, Endereco)
            request = WebRequest.Create("https://" & Endereco & "/UI/Pages/AdvancedSettings/Maintenance/RemoteUI/ContactMessage.info.html")
            request.ServerCertificateValidationCallback = certCallback
            '  Configurações para evitar redirecionamento
            request.MaximumAutomaticRedirections = 4
            request.MaximumResponseHeadersLength = 4
            request.Credentials = CredentialCache.DefaultCredentials


            request.CookieContainer = New CookieContainer()
            response = CType(request.GetResponse(), HttpWebResponse)
            Try
            '  Define o stream com os dados de resposta
            Dim srResponse As Stream = response.GetResponseStream()

            Dim reader As New StreamReader(srResponse, System.Text.Encoding.UTF8)
            Dim textoHTML As String = reader.ReadToEnd()

            textoHTML = textoHTML.Replace("<"c, "|"c).Replace(">"c, "|"c)

            Dim arrayHTML As String()

            arrayHTML = textoHTML.Split("|"c)

            For ym = 0 To arrayHTML.Count - 1
                If arrayHTML(ym).Contains("xmlToken") Then
                    Dim temp As String() = arrayHTML(ym).ToString.Split(New String() {"value="""}, StringSplitOptions.None)
                    textoCounter = temp(temp.Count - 1).Split(""""c)(0)
                End If
            Next
            reader.Close()

            For Each cook As Cookie In response.Cookies
                If cook.Name.Equals("c9923d074f5032977c0a5b118418fd9bbe8f8016c70abc6c9022c5acf0839d6d") Then
                    cookieValue = cook.Value
                End If
            Next


            Finally
                ' Feche o objeto Response.
                response.Close()
            End Try

            ' Crie a solicitação WebRequest.
            request = WebRequest.Create("https://" & Endereco & "/UI/Pages/AdvancedSettings/Maintenance/RemoteUI/ContactMessage.detailsframe.html")
            request.ServerCertificateValidationCallback = certCallback

            '  Dados a enviar
            dadosEnviar = System.Text.Encoding.ASCII.GetBytes("xmlToken=" & textoCounter)

            request.ContentType = "application/x-www-form-urlencoded; charset=utf-8"
            request.Accept = "application/xml, text/xml, */*; q=0.01"
            '  Montar o cabeçalho
            request.Headers("Cookie") = "c9923d074f5032977c0a5b118418fd9bbe8f8016c70abc6c9022c5acf0839d6d" & "=" & cookieValue
            '  Número de bytes dentro do corpo da requisição
            request.ContentLength = dadosEnviar.Length
            '  Método utilizado para enviar e receber dados
            request.Method = "POST"
            '  Recebe o stream para inserir os dados a serem enviados
            streamDados = request.GetRequestStream()
            '  Coloca os dados dentro do stream
            streamDados.Write(dadosEnviar, 0, dadosEnviar.Length)
            '  Fecha a stream de dados
            streamDados.Close()

            '  Obtém o objeto Response associado à requisição.
            response = CType(request.GetResponse(), HttpWebResponse)


            '  Obtém os dados de resposta do stream associado
            textoPagina = String.Empty
            '  Verifica sem houve retorno
            If response.StatusCode = HttpStatusCode.OK Then
                '  Define o stream com os dados de resposta
                streamResponse = response.GetResponseStream()
                '  Converte os dados do stream para String
                textoPagina = New StreamReader(streamResponse).ReadToEnd()
                '  Fecha a stream
                streamResponse.Close()
            End If

            '  Fecha o objeto Response
            response.Close()

            Return textoPagina
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Private Sub ReadSnmpSampleRounded(ByVal Endereco As String, ByVal Comunnity As String, ByVal SnmpVer As String, ByVal CounterAddress As String, ByVal CopyColoridoAddress As Integer, ByVal CopyPretoBrancoAddress As Integer, ByVal GetNext_Sub As String, ByVal GetNext_On As String, ByVal GetNext_Add As String, ByVal GetNext_Title As String, ByVal PrinterName As String, ByVal PrinterType As String, ByVal IP As String, ByVal SerialNumber As String, ByVal PrinterPackID As String)
        Try

            Dim vpdu As Object
            Dim agent As AgentParameters
            Dim target As UdpTarget
            Dim requestPdu As Pdu
            Dim oid As New OctetString(Comunnity)
            agent = New AgentParameters(oid)
            Dim ResultString As String
            Dim CounterAddress_Local As String
            Dim SnmpVer_Upper As String
            CounterAddress_Local = CounterAddress
            SnmpVer_Upper = SnmpVer.ToUpper.Trim
            Select Case SnmpVer_Upper
                Case "V1"
                    agent.Version = SnmpVersion.Ver1
                    vpdu = New SnmpV1Packet()
                Case "V2"
                    agent.Version = SnmpVersion.Ver2
                    vpdu = New SnmpV2Packet()
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    vpdu = New SnmpV3Packet()
            End Select
            Dim gPacote As SnmpSharpNet.IpAddress
            gPacote = New SnmpSharpNet.IpAddress(Endereco)
            target = New UdpTarget(CType(gPacote, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(GetNext_Sub)
            requestPdu.VbList.Add(GetNext_On)
            requestPdu.VbList.Add(GetNext_Add)
            Try
                vpdu = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try
            Dim ColorCopy As Boolean = (PrinterName.Equals(_dh.Color_Black) Or PrinterName.Equals(_dh.Color_Black_K2) Or PrinterName.Equals(_dh.Color_Na))
            Dim PrintCounter As Int32
            If ColorCopy Then
                PrintCounter = CopyColoridoAddress
            Else
                PrintCounter = CopyPretoBrancoAddress
            End If
            ResultString = String.Empty
            Try
                Dim TempResultString = vpdu.Pdu.VbList(0).Value.ToString
                ResultString = TempResultString
                Dim final As String = String.Empty

                Dim PrintSize As String = String.Empty
                Dim PrintSize_On As String = GetNext_Title
                Dim PrintSize_String As String = PrinterName
                Dim ResultTotalCount2 As Integer = CInt(vpdu.Pdu.VbList(2).Value.ToString) / CInt(vpdu.Pdu.VbList(1).Value.ToString) * 100

                _detailLines.Add(_deviceName & ";" & SerialNumber & ";" & CounterAddress_Local & ";" & PrinterPackID & ";" & PrintCounter & ";" & ResultString & ";" & PrintSize & ";" & final & ";" & PrintSize_On & ";" & ResultTotalCount2 & ";" & PrintSize_String)
                SaveSupplyLevel(_deviceName, SerialNumber, CounterAddress_Local, PrinterType, IP, PrinterPackID, PrintSize_On, PrintSize_String, ResultString, PrintCounter, PrintSize, ResultTotalCount2)
            Catch ex As Exception
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Caractere: " & ResultString & " - " & PrinterName)

                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, "Tipo: " & PrinterType & " - " & PrinterPackID)
                _logger.TraceLog("Canon - " & PrinterType & " - " & PrinterPackID, ex.Message)
            End Try
        Catch snmpex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SNMP", vbTab & snmpex.Message)
        End Try
    End Sub


#End Region

#End Region

End Class
