Imports TorneRo.Resources
Imports System.Xml
Imports System.Data.OleDb
Imports System.Management
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports SnmpSharpNet
Imports System.Text

Partial Public Class GetData

#Region "SNMP PERFIS"
    Public Function CarregaPerfilSnmp(Perfil As String, Endereco As String) As SnmpConfig
        Dim PerfilCarregado As New SnmpConfig

        Try
            Dim XmlPerfil As New XmlDocument
            XmlPerfil.Load(Perfil)
            PerfilCarregado.PERFIL = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549368)).InnerText
            PerfilCarregado.SNMP_VERSION = CInt(XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549367)).InnerText)
            PerfilCarregado.SNMP_COMMUNITY = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549349)).InnerText
            PerfilCarregado.SNMP_SEC_LEVEL = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549333)).InnerText
            PerfilCarregado.SNMP_USERNAME = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549314)).InnerText
            PerfilCarregado.SNMP_AUTHPROTOCOL = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549299)).InnerText
            PerfilCarregado.SNMP_AUTHPASS = _cipher.Decripta(My.Computer.Name, XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549284)).InnerText)
            PerfilCarregado.SNMP_PRIVPROTOCOL = XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549269)).InnerText
            PerfilCarregado.SNMP_PRIVPASS = _cipher.Decripta(My.Computer.Name, XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549254)).InnerText)
            PerfilCarregado.SNMP_TIMEOUT = CStr(CInt(XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549751)).InnerText))
            PerfilCarregado.SNMP_RETRY = CStr(CInt(XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549733)).InnerText))
            PerfilCarregado.SNMP_PORT = CStr(CInt(XmlPerfil.SelectSingleNode(ResourceStrings.GetString(82412678)).SelectSingleNode(ResourceStrings.GetString(82549713)).InnerText))
            PerfilCarregado.DEVICE_ADDRESS = Endereco
            PerfilCarregado.PERFIL_OK = True
        Catch ex As Exception
            PerfilCarregado.PERFIL_OK = False
            _logger.TraceLog("SNMP", String.Format(ResourceStrings.GetString(82549706), Perfil, ex.Message))
        End Try

        Return PerfilCarregado
    End Function

    Public Function GetSnmpVersion(SnmpPerfil As SnmpConfig, Comunidade As String) As Integer
        Dim snmpP1 As SnmpSharpNet.Pdu
        Dim snmpP2 As SnmpSharpNet.Pdu
        Dim snmpP3 As SnmpSharpNet.Pdu
        Dim snmpP4 As SnmpSharpNet.Pdu
        Dim snmpRequestV1 As Object
        Dim snmpRequestV2 As Object
        Dim snmpRequestV3 As Object
        Dim mypParam As SnmpSharpNet.AgentParameters
        Dim mypParam2 As SnmpSharpNet.AgentParameters
        Dim unsecureTarget As SnmpSharpNet.UdpTarget
        Dim pv3 As SnmpSharpNet.SnmpV3Packet      'Represents SNMPv3 format packet
        Dim secureParam As SnmpSharpNet.SecureAgentParameters
        Dim LPRIVACYPROTOCOL As SnmpSharpNet.PrivacyProtocols
        Dim LAUTHENTICATIONDIGESTS As SnmpSharpNet.AuthenticationDigests
        Dim AgentVersion As String

        If Comunidade <> String.Empty Then
            Try
                _logger.TraceLog("SNMP", String.Format("Verificando a versão do DEVICE:{0} com o PERFIL", SnmpPerfil.DEVICE_ADDRESS, Comunidade))
                Dim octetstring1 As New SnmpSharpNet.OctetString(Comunidade)
                mypParam = New SnmpSharpNet.AgentParameters(octetstring1)
                mypParam.Version = SnmpSharpNet.SnmpVersion.Ver2   'set snmp version to 2

                snmpRequestV1 = New SnmpSharpNet.SnmpV1Packet     'snmp response data

                Dim Target1 As New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress(SnmpPerfil.DEVICE_ADDRESS), SnmpPerfil.SNMP_PORT, SnmpPerfil.SNMP_TIMEOUT, SnmpPerfil.SNMP_RETRY)
                snmpP1 = New SnmpSharpNet.Pdu(PduType.Get)
                snmpP1.VbList.Add("1.3.6.1.2.1.1.5.0")
                Try
                    snmpRequestV1 = Target1.Request(snmpP1, mypParam)
                Finally
                    Target1.Close()
                End Try

                If Not snmpRequestV1.Pdu.VbList(0).Value.ToString.Equals("noSuchInstance") And Not snmpRequestV1.Pdu.VbList(0).Value.ToString.Equals("noSuchObject") Then
                    _logger.TraceLog("SNMP", String.Format("VBList: {0}", snmpRequestV1.Pdu.VbList(0).Value.ToString))
                    Call ValidaPerfisSNMP(2, Comunidade, Comunidade)
                    Return (2)
                End If

            Catch ex As SnmpSharpNet.SnmpException
                _logger.TraceLog("SNMP", String.Format("{0} -{1}", SnmpPerfil.DEVICE_ADDRESS, ex.Message))
            End Try


            Try
                _logger.TraceLog("SNMP", String.Format("Verificando a versão do DEVICE:{0} com o COMUNIDADE", SnmpPerfil.DEVICE_ADDRESS))
                Dim octetstring1 As New SnmpSharpNet.OctetString(Comunidade)
                mypParam2 = New SnmpSharpNet.AgentParameters(octetstring1)
                mypParam2.Version = SnmpSharpNet.SnmpVersion.Ver1   'set snmp version to 1

                snmpRequestV2 = New SnmpSharpNet.SnmpV1Packet     'snmp response data

                Dim Target2 As New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress(SnmpPerfil.DEVICE_ADDRESS), SnmpPerfil.SNMP_PORT, SnmpPerfil.SNMP_TIMEOUT, SnmpPerfil.SNMP_RETRY)
                snmpP2 = New SnmpSharpNet.Pdu(PduType.Get)
                snmpP2.VbList.Add("1.3.6.1.2.1.1.5.0")
                Try
                    snmpRequestV2 = Target2.Request(snmpP2, mypParam2)
                Finally
                    Target2.Close()
                End Try

                If Not snmpRequestV2.Pdu.VbList(0).Value.ToString.Equals("noSuchInstance") And Not snmpRequestV2.Pdu.VbList(0).Value.ToString.Equals("noSuchObject") Then
                    _logger.TraceLog("SNMP", String.Format("VBList: {0}", snmpRequestV2.Pdu.VbList(0).Value.ToString))
                    Call ValidaPerfisSNMP(1, Comunidade, Comunidade)
                    Return (1)
                End If

            Catch ex As SnmpSharpNet.SnmpException
                _logger.TraceLog("SNMP", String.Format("{0} -{1}", SnmpPerfil.DEVICE_ADDRESS, ex.Message))
            End Try
        Else
            Try

                _logger.TraceLog("SNMP", String.Format("Verificando a versão do DEVICE:{0} com o PERFIL", SnmpPerfil.DEVICE_ADDRESS))
                Dim octetstring1 As New SnmpSharpNet.OctetString(SnmpPerfil.SNMP_COMMUNITY)
                mypParam2 = New SnmpSharpNet.AgentParameters(octetstring1)
                mypParam2.Version = SnmpSharpNet.SnmpVersion.Ver2   'set snmp version to 2

                snmpRequestV2 = New SnmpSharpNet.SnmpV1Packet     'snmp response data

                Dim Target2 As New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress(SnmpPerfil.DEVICE_ADDRESS), SnmpPerfil.SNMP_PORT, SnmpPerfil.SNMP_TIMEOUT, SnmpPerfil.SNMP_RETRY)
                snmpP2 = New SnmpSharpNet.Pdu(PduType.Get)
                snmpP2.VbList.Add("1.3.6.1.2.1.1.5.0")
                Try
                    snmpRequestV2 = Target2.Request(snmpP2, mypParam2)
                Finally
                    Target2.Close()
                End Try

                If Not snmpRequestV2.Pdu.VbList(0).Value.ToString.Equals("noSuchInstance") And Not snmpRequestV2.Pdu.VbList(0).Value.ToString.Equals("noSuchObject") Then
                    _logger.TraceLog("SNMP", String.Format("VBList: {0}", snmpRequestV2.Pdu.VbList(0).Value.ToString))
                    Return (2)
                End If
            Catch ex As SnmpSharpNet.SnmpException
                _logger.TraceLog("SNMP", String.Format("{0} -{1}", SnmpPerfil.DEVICE_ADDRESS, ex.Message))
            End Try

            Try

                _logger.TraceLog("SNMP", String.Format("Verificando a versão do DEVICE:{0} com o PERFIL", SnmpPerfil.DEVICE_ADDRESS))
                Dim octetstring1 As New SnmpSharpNet.OctetString(SnmpPerfil.SNMP_COMMUNITY)
                mypParam2 = New SnmpSharpNet.AgentParameters(octetstring1)
                mypParam2.Version = SnmpSharpNet.SnmpVersion.Ver1   'set snmp version to 1 

                snmpRequestV3 = New SnmpSharpNet.SnmpV1Packet     'snmp response data

                Dim Target2 As New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress(SnmpPerfil.DEVICE_ADDRESS), SnmpPerfil.SNMP_PORT, SnmpPerfil.SNMP_TIMEOUT, SnmpPerfil.SNMP_RETRY)
                snmpP3 = New SnmpSharpNet.Pdu(PduType.Get)
                snmpP3.VbList.Add("1.3.6.1.2.1.1.5.0")
                Try
                    snmpRequestV3 = Target2.Request(snmpP3, mypParam2)
                Finally
                    Target2.Close()
                End Try

                If Not snmpRequestV3.Pdu.VbList(0).Value.ToString.Equals("noSuchInstance") And Not snmpRequestV3.Pdu.VbList(0).Value.ToString.Equals("noSuchObject") Then
                    _logger.TraceLog("SNMP", String.Format("VBList: {0}", snmpRequestV3.Pdu.VbList(0).Value.ToString))
                    Return (1)
                End If
            Catch ex As SnmpSharpNet.SnmpException
                _logger.TraceLog("SNMP", String.Format("{0} -{1}", SnmpPerfil.DEVICE_ADDRESS, ex.Message))
            End Try

            Try

                _logger.TraceLog("SNMP", String.Format("Verificando a versão do DEVICE:{0} com o PERFIL", SnmpPerfil.DEVICE_ADDRESS))
                '************************************************************************************************************
                '*********************************************** SNMP V3 ****************************************************
                '************************************************************************************************************

                AgentVersion = SnmpPerfil.SNMP_AUTHPROTOCOL.ToLower
                Select Case AgentVersion
                    Case "md5"
                        LAUTHENTICATIONDIGESTS = SnmpSharpNet.AuthenticationDigests.MD5
                    Case "sha"
                        LAUTHENTICATIONDIGESTS = SnmpSharpNet.AuthenticationDigests.SHA1
                    Case "none"
                        LAUTHENTICATIONDIGESTS = SnmpSharpNet.AuthenticationDigests.None
                    Case Else
                        LAUTHENTICATIONDIGESTS = SnmpSharpNet.AuthenticationDigests.None
                End Select

                AgentVersion = SnmpPerfil.SNMP_PRIVPROTOCOL.ToLower
                Select Case AgentVersion
                    Case ResourceStrings.GetString(82550466)
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.TripleDES
                    Case "des"
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.DES
                    Case "aes128"
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.AES128
                    Case "aes192"
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.AES192
                    Case "aes256"
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.AES256
                    Case "none"
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.None
                    Case Else
                        LPRIVACYPROTOCOL = SnmpSharpNet.PrivacyProtocols.None
                End Select

                ' Set peer IP address
                Dim peerIP As New SnmpSharpNet.IpAddress(SnmpPerfil.DEVICE_ADDRESS)
                ' Create target
                unsecureTarget = New SnmpSharpNet.UdpTarget(peerIP, SnmpPerfil.SNMP_PORT, SnmpPerfil.SNMP_TIMEOUT, SnmpPerfil.SNMP_RETRY)
                ' Create secure parameter object
                secureParam = New SnmpSharpNet.SecureAgentParameters
                ' Force engine ID discovery
                If unsecureTarget.Discovery(secureParam).Equals(False) Then
                    unsecureTarget.Close()
                    Return (0)
                End If

                snmpP4 = New SnmpSharpNet.Pdu(PduType.Get)
                snmpP4.VbList.Add("1.3.6.1.2.1.1.5.0")


                If SnmpPerfil.SNMP_SEC_LEVEL.ToLower.Equals("none") Then
                    secureParam.noAuthNoPriv(SnmpPerfil.SNMP_USERNAME)
                End If


                If SnmpPerfil.SNMP_SEC_LEVEL.ToLower.Equals("authnopriv") Then
                    secureParam.authNoPriv(SnmpPerfil.SNMP_USERNAME, LAUTHENTICATIONDIGESTS, SnmpPerfil.SNMP_AUTHPASS)
                End If


                If SnmpPerfil.SNMP_SEC_LEVEL.ToLower.Equals("authpriv") Then
                    secureParam.authPriv(SnmpPerfil.SNMP_USERNAME, LAUTHENTICATIONDIGESTS, SnmpPerfil.SNMP_AUTHPASS, LPRIVACYPROTOCOL, SnmpPerfil.SNMP_PRIVPASS)
                End If


                pv3 = unsecureTarget.Request(snmpP4, secureParam) 'make a request
                If Not pv3 Is Nothing Then
                    If Not pv3.ScopedPdu.Type.Equals(PduType.Report) Then
                        If pv3.Pdu.ErrorStatus <> 0 Then
                            unsecureTarget.Close()
                        Else
                            unsecureTarget.Close()
                            _logger.TraceLog("SNMP", String.Format("VBList: {0}", pv3.Pdu.VbList(0).Value.ToString))
                            Return (3)
                        End If
                    End If
                End If
            Catch ex As SnmpSharpNet.SnmpException
                _logger.TraceLog("SNMP", String.Format("{0} -{1}", SnmpPerfil.DEVICE_ADDRESS, ex.Message))
            Finally
                If unsecureTarget IsNot Nothing Then unsecureTarget.Close()
            End Try
        End If

        Return (0)
    End Function

#End Region


#Region "WEB REQUEST"

    Public Function Web_Request(url As String, RegxMatches As String)
        Dim Sentenca As String
        Dim result As String
        Dim requestdata As String

        result = String.Empty
        Try

            ' Workaround  
            Dim wc As Net.WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))

            requestdata = wc.DownloadString(url)
            _logger.TraceLog("Web_Request", requestdata)

            Dim matches As MatchCollection = Regex.Matches(requestdata, RegxMatches)
            For Each Match As Match In matches

                Sentenca = Match.Groups(1).Value
                If Sentenca.StartsWith("document.WebToPrint") Then

                ElseIf Sentenca.ToLower.StartsWith("let") Then

                ElseIf Sentenca.ToLower.StartsWith("const") Then

                ElseIf Not Sentenca.Trim = String.Empty Then
                    result &= vbLf & Sentenca.Trim
                End If
            Next

        Catch ex As Exception
            _errorLog.Add("*************************************************************************")
            _errorLog.Add(String.Format("{0:g}: Exception on Sub Drag_StateChanged", DateTime.Now))
            _errorLog.Add(String.Format("{0:g}: Erro ao acessar a URL: {1}", DateTime.Now, url))
            _errorLog.Add(String.Format("{0:g}: Erro {1}", DateTime.Now, ex.Message))
            _errorLog.Add("*************************************************************************")
            GravaLogError()
        End Try
        Return result
    End Function
#End Region

End Class
