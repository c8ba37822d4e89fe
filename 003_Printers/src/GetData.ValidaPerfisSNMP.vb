' Reads printer data over SNMP and turns it into report lines. ValidaPerfisSNMP creates a default
' XML SNMP profile when none exists, and SNMP_Get_Value loads a per-address profile through
' CarregaPerfilSnmp and sends one GET using SNMP v1, v2 or v3. The two Lexmark methods walk an OID
' subtree with GetNext and take each row's index from the last OID arc. For each row they fetch
' two related values with QueryValueInt, label the row with LexmarkCountersGetType and append
' formatted lines to the shared _reportLines list. HexToString and IsHexadecimal are standalone
' string helpers.
#Region "Imports"
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.CallType
Imports TorneRoXml.Printers
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net.Sockets
Imports System.Management
Imports System.ServiceProcess
#End Region
Partial Public Class GetData


    ''' <summary>
    ''' Writes a default profile document only when the profile file is missing, so an existing
    ''' profile is never overwritten. The root element holds child elements in a fixed order: the
    ''' given profile name, the version as text, several fixed resource values, one empty value, and
    ''' then the numbers 1000, 1 and 161.
    ''' </summary>
    Public Sub ValidaPerfisSNMP(Version As Integer, Comunidade As String, Perfil As String)
        Try
            If File.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82561624)).Equals(False) Then
                Dim writer As XmlTextWriter
                ' The folder is checked and created before the writer opens the file, because
                ' XmlTextWriter cannot create a file inside a folder that does not exist.
                Dim source As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82549480)).Equals(False)
                If source Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82549480))
                End If
                ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8.
                writer = New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82561624), Nothing)
                writer.WriteStartDocument()
                ' Indentation is set before the first element is written, so the whole body comes
                ' out indented.
                writer.Formatting = Formatting.Indented
                writer.WriteStartElement(ResourceStrings.GetString(82412678))
                writer.WriteElementString(ResourceStrings.GetString(82549368), Perfil)
                writer.WriteElementString(ResourceStrings.GetString(82549367), CStr(Version))
                writer.WriteElementString(ResourceStrings.GetString(82549349), ResourceStrings.GetString(82561603))
                writer.WriteElementString(ResourceStrings.GetString(82549333), ResourceStrings.GetString(82561586))
                writer.WriteElementString(ResourceStrings.GetString(82549314), String.Empty)
                writer.WriteElementString(ResourceStrings.GetString(82549299), ResourceStrings.GetString(82561586))
                writer.WriteElementString(ResourceStrings.GetString(82549284), ResourceStrings.GetString(82561583))
                writer.WriteElementString(ResourceStrings.GetString(82549269), ResourceStrings.GetString(82561586))
                writer.WriteElementString(ResourceStrings.GetString(82549254), ResourceStrings.GetString(82561583))
                writer.WriteElementString(ResourceStrings.GetString(82549751), CStr(1000))
                writer.WriteElementString(ResourceStrings.GetString(82549733), CStr(1))
                writer.WriteElementString(ResourceStrings.GetString(82549713), CStr(161))
                writer.WriteEndElement()
                writer.Close()
            End If
        Catch exception As Exception
            ' Any I/O or XML error is only logged, so the caller gets no signal that the profile
            ' was not created.
            Me._logger.TraceLog(ResourceStrings.GetString(82561548), ResourceStrings.GetString(82562032) & exception.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Has no declared return type, so it returns Object. The result is the trimmed text of the
    ''' first returned variable binding. It stays Nothing when the profile is not usable, the reply
    ''' is empty, the agent reports an error status, a v3 Report PDU comes back, or any exception is
    ''' raised.
    ''' </summary>
    Public Function SNMP_Get_Value(ByVal Endereco As String, ByVal OID As String)
        Dim SNMPValor As Object = Nothing
        Try
            Dim sAuthenticationDigests As AuthenticationDigests
            Dim SnmpVersion As Integer
            Dim sPersistencia As Boolean
            Dim sPrivacyProtocols As PrivacyProtocols
            Dim SegLevel As String = Nothing
            Dim loop2 As SnmpConfig = New SnmpConfig()

            ' Each device address gets its own profile file, built from the application folder and
            ' the address through a format string.
            Dim SNMPFile As String = String.Format(ResourceStrings.GetString(82549459), My.Application.Info.DirectoryPath, Endereco)

            ' Every SNMP setting used below (port, timeout, retries, version, credentials,
            ' protocols) comes from this loaded profile. Nothing is sent unless it reports
            ' PERFIL_OK.
            loop2 = Me.CarregaPerfilSnmp(SNMPFile, Endereco)

            Dim IpAddres As IpAddress

            Dim target As UdpTarget
            If loop2.PERFIL_OK.Equals(True) Then
                ' The profile text is lower-cased before it is compared. Any unrecognised protocol
                ' falls back to AuthenticationDigests.None instead of failing.
                Select Case loop2.SNMP_AUTHPROTOCOL.ToLower()
                    Case ResourceStrings.GetString(82550501)
                        sAuthenticationDigests = AuthenticationDigests.MD5
                        Exit Select
                    Case ResourceStrings.GetString(82550495)
                        sAuthenticationDigests = AuthenticationDigests.SHA1
                        Exit Select
                    Case ResourceStrings.GetString(82550473)
                        sAuthenticationDigests = AuthenticationDigests.None
                        Exit Select
                    Case Else
                        sAuthenticationDigests = AuthenticationDigests.None
                        Exit Select
                End Select
                ' The privacy protocol is mapped the same way, and unknown names fall back to
                ' PrivacyProtocols.None.
                Select Case loop2.SNMP_PRIVPROTOCOL.ToLower()
                    Case ResourceStrings.GetString(82550466)
                        sPrivacyProtocols = PrivacyProtocols.AES256
                        Exit Select
                    Case ResourceStrings.GetString(82550450)
                        sPrivacyProtocols = PrivacyProtocols.DES
                        Exit Select
                    Case ResourceStrings.GetString(82550444)
                        sPrivacyProtocols = PrivacyProtocols.TripleDES
                        Exit Select
                    Case ResourceStrings.GetString(82550427)
                        sPrivacyProtocols = PrivacyProtocols.AES128
                        Exit Select
                    Case ResourceStrings.GetString(82550422)
                        sPrivacyProtocols = PrivacyProtocols.AES192
                        Exit Select
                    Case ResourceStrings.GetString(82550473)
                        sPrivacyProtocols = PrivacyProtocols.None
                        Exit Select
                    Case Else
                        sPrivacyProtocols = PrivacyProtocols.None
                        Exit Select
                End Select

                IpAddres = New IpAddress(Endereco)
                ' Port, timeout and retry count are converted with CInt, so a non-numeric profile
                ' value throws here and ends up in the outer Catch.
                target = New UdpTarget(IpAddres, CInt(loop2.SNMP_PORT), CInt(loop2.SNMP_TIMEOUT), CInt(loop2.SNMP_RETRY))
                SnmpVersion = loop2.SNMP_VERSION

                ' The three version blocks are separate If statements, and each one re-reads
                ' SNMP_VERSION. At most one of them runs, and a version other than 1, 2 or 3 sends
                ' nothing.
                If SnmpVersion.Equals(3) Then
                    Dim snmpv3 As SecureAgentParameters = New SecureAgentParameters()
                    Dim snmpVersion3 As SnmpV3Packet
                    ' SnmpSharpNet's v3 discovery fills snmpv3 with the agent's engine identity,
                    ' which the later authenticated request depends on.
                    sPersistencia = target.Discovery(snmpv3).Equals(False)
                    Dim wi As Pdu
                    If sPersistencia Then
                        target.Close()
                    End If
                    wi = New Pdu(PduType.Get)
                    wi.VbList.Add(OID)
                    ' The three security-level checks are independent. The lowered level is
                    ' compared against each resource string, and only the one that matches sets
                    ' the user and the keys on snmpv3.
                    SegLevel = loop2.SNMP_SEC_LEVEL.ToLower()
                    If SegLevel.Equals(ResourceStrings.GetString(82550473)) Then
                        snmpv3.noAuthNoPriv(loop2.SNMP_USERNAME)
                    End If
                    SegLevel = loop2.SNMP_SEC_LEVEL.ToLower()
                    If SegLevel.Equals(ResourceStrings.GetString(82550405)) Then
                        snmpv3.authNoPriv(loop2.SNMP_USERNAME, sAuthenticationDigests, loop2.SNMP_AUTHPASS)
                    End If
                    SegLevel = loop2.SNMP_SEC_LEVEL.ToLower()
                    If SegLevel.Equals(ResourceStrings.GetString(82550398)) Then
                        snmpv3.authPriv(loop2.SNMP_USERNAME, sAuthenticationDigests, loop2.SNMP_AUTHPASS, sPrivacyProtocols, loop2.SNMP_PRIVPASS)
                    End If
                    snmpVersion3 = CType(target.Request(wi, snmpv3), SnmpV3Packet)
                    If (snmpVersion3 IsNot Nothing) Then
                        ' In SNMPv3 a Report PDU carries an agent-side error rather than the
                        ' requested value, so it is ignored without being logged.
                        If Not snmpVersion3.ScopedPdu.Type.Equals(PduType.Report) Then
                            If snmpVersion3.Pdu.ErrorStatus.Equals(0) Then
                                target.Close()
                                ' Only VbList(0) is read because exactly one OID was put into the
                                ' request.
                                SNMPValor = snmpVersion3.Pdu.VbList(0).Value.ToString().Trim()
                            Else
                                target.Close()
                                ' A non-zero error status is logged with the address, the OID and
                                ' the numeric status, and the result stays Nothing.
                                Me._logger.TraceLog(Endereco, String.Format(ResourceStrings.GetString(82561992), Endereco, OID, CStr(snmpVersion3.Pdu.ErrorStatus).ToString()))
                            End If
                        End If
                    End If
                End If
                SnmpVersion = loop2.SNMP_VERSION
                If SnmpVersion.Equals(2) Then
                    ' Versions 2 and 1 authenticate with the profile's community string instead of
                    ' the v3 user settings.
                    Dim octets As OctetString = New OctetString(loop2.SNMP_COMMUNITY)
                    Dim snmpParams As AgentParameters = New AgentParameters(octets)
                    Dim pdu As Pdu = New Pdu(PduType.Get)
                    pdu.VbList.Add(OID)
                    snmpParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Dim numValue As SnmpV2Packet = CType(target.Request(pdu, snmpParams), SnmpV2Packet)
                    ' A Nothing reply leaves the result as Nothing and writes no log entry.
                    If (numValue IsNot Nothing) Then
                        If Not numValue.Pdu.ErrorStatus.Equals(0) Then
                            target.Close()
                            Me._logger.TraceLog(Endereco, String.Format(ResourceStrings.GetString(82561929), Endereco, OID, CStr(numValue.Pdu.ErrorStatus).ToString()))
                        Else
                            target.Close()
                            SNMPValor = numValue.Pdu.VbList(0).Value.ToString().Trim()
                        End If
                    End If
                End If
                SnmpVersion = loop2.SNMP_VERSION
                If SnmpVersion.Equals(1) Then
                    Dim octetsV1 As OctetString = New OctetString(loop2.SNMP_COMMUNITY)
                    Dim snmpParamV1 As AgentParameters = New AgentParameters(octetsV1)
                    Dim DadoV1 As Pdu = New Pdu(PduType.Get)
                    DadoV1.VbList.Add(OID)
                    snmpParamV1.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Dim numValue As SnmpV1Packet = CType(target.Request(DadoV1, snmpParamV1), SnmpV1Packet)
                    If (numValue IsNot Nothing) Then
                        If Not numValue.Pdu.ErrorStatus.Equals(0) Then
                            target.Close()
                            Me._logger.TraceLog(Endereco, String.Format(ResourceStrings.GetString(82561878), Endereco, OID, CStr(numValue.Pdu.ErrorStatus).ToString()))
                        Else
                            target.Close()
                            SNMPValor = numValue.Pdu.VbList(0).Value.ToString().Trim()
                        End If
                    End If
                End If
                ' This final Close covers the paths that never closed the target, such as an empty
                ' reply or an unmatched version.
                target.Close()
            End If
        Catch exception As Exception
            ' Exceptions from parsing the profile, building the address or the network request are
            ' all logged here, and the method still returns.
            Me._logger.TraceLog(Endereco, String.Format(ResourceStrings.GetString(82561815), Endereco, OID, exception.Message))
        End Try
        Return SNMPValor
    End Function


    ''' <summary>
    ''' Decodes pairs of hex digits into characters. For example, "41" becomes 65, which Chr turns
    ''' into "A". First the separator held by the resource string is removed and the text is
    ''' upper-cased.
    ''' </summary>
    Function HexToString(ByVal hexString As String) As String
        Try
            hexString = hexString.Replace(ResourceStrings.GetString(82412121), String.Empty).ToUpper()
            ' Odd-length input cannot be split into pairs, so the cleaned input is returned
            ' unchanged and not decoded.
            If hexString.Length Mod 2 <> 0 Then
                Return hexString
            End If

            Dim plainText As StringBuilder = New StringBuilder()
            For i As Integer = 0 To hexString.Length - 1 Step 2
                Dim hexChar As String = hexString.Substring(i, 2)
                Dim decValue As Integer = Convert.ToInt32(hexChar, 16)
                ' Chr maps values above 127 through the current ANSI code page, so the result for
                ' those bytes depends on the machine.
                plainText.Append(Chr(decValue))
            Next

            Return plainText.ToString()

        Catch ex As Exception
            ' A pair that is not valid hex makes Convert.ToInt32 throw. The error is logged and an
            ' empty string is returned.
            Me._logger.TraceLog(ResourceStrings.GetString(82562260), ResourceStrings.GetString(82562247) & ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Removes the same separator and upper-cases the text, then tests it against a regex pattern
    ''' held in a resource string. Whether the whole string must be hex depends on the pattern's
    ''' anchors. Input of Nothing throws, because nothing here catches it.
    ''' </summary>
    Function IsHexadecimal(ByVal hexString As String) As Boolean
        hexString = hexString.Replace(ResourceStrings.GetString(82412121), String.Empty).ToUpper()
        If Regex.IsMatch(hexString, ResourceStrings.GetString(82562227)) = True Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Walks the subtree under one base OID. It reports only rows whose label equals the one
    ''' LexmarkCountersGetType returns for code 1 with status 5, adding one line per matching row to
    ''' _reportLines. All errors are swallowed, so the caller cannot tell a failed walk from a walk
    ''' with no matches.
    ''' </summary>
    Public Sub LexmarkGetCounters_sheets(Endereco As String, VerSNMP As String, Comunidade As String, Revenda As String, ClienteRevenda As String, Atualizacao As String, SerialNumber As String)

        Try
            Dim packet As Object

            ' Prepare agent community based on version
            Dim Community As OctetString = New OctetString(Comunidade)

            ' Create a list of parameters for one of the data sets

            Dim objAgentParameters As AgentParameters = New AgentParameters(Community)

            ' The version text is trimmed and upper-cased, then matched against resource strings.
            ' If nothing matches, the agent parameters keep their default version.
            Select Case VerSNMP.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    objAgentParameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    objAgentParameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    objAgentParameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            ' Get next value
            Dim objipaddress As IpAddress = New IpAddress(Endereco)
            ' The port, timeout and retry values are fixed here at 161, 2000 ms and 1 retry, and
            ' the device profile used by SNMP_Get_Value is ignored.
            Dim objtarget As UdpTarget = New UdpTarget(objipaddress, 161, 2000, 1)


            ' One GetNext PDU is reused for every step of the walk, so its variable list must be
            ' emptied after each request.
            Dim pdu As Pdu = New Pdu(PduType.GetNext)

            Dim strOID As String = ResourceStrings.GetString(82562203)
            ' The walk goes on while the agent keeps returning OIDs that begin with the base OID.
            ' The first OID returned outside the subtree ends the loop.
            While strOID.StartsWith(ResourceStrings.GetString(82562203))


                pdu.VbList.Add(strOID)
                packet = objtarget.Request(pdu, objAgentParameters)

                ' packet is declared Object, so Pdu and VbList are resolved by late binding at run
                ' time.
                If packet.Pdu.VbList(0).Oid.ToString().StartsWith(ResourceStrings.GetString(82562203)) Then

                    ' The last arc of the returned OID is the row index. For example, a returned
                    ' OID ending in ".7" gives ultimo = "7".
                    Dim parts As String() = packet.Pdu.VbList(0).Oid.ToString().Split(".")
                    Dim ultimo As String = parts(parts.Count - 1)

                    ' The inner Try swallows per-row failures, such as a non-numeric value, so one
                    ' bad row does not stop the walk.
                    Try
                        ' The row index is appended directly to two other base OIDs, so the total
                        ' and the status come from the same row as the walked value.
                        Dim total As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562173) & ultimo)

                        Dim status As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562131) & ultimo)

                        ' The walked value itself is the numeric type code passed to
                        ' LexmarkCountersGetType.
                        Dim type As String = LexmarkCountersGetType(CInt(packet.Pdu.VbList(0).Value.ToString()), status)


                        If type.Equals(ResourceStrings.GetString(82562089)) Then
                            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, type, total}))
                        End If

                    Catch
                    End Try

                End If

                ' The next request starts from the OID just returned, which moves the walk forward
                ' one row at a time.
                strOID = packet.Pdu.VbList(0).Oid.ToString()

                ' Without this Clear, varbinds would pile up in the reused PDU and VbList(0) would
                ' keep pointing at the first OID, so the walk would never advance.
                pdu.VbList.Clear()
            End While
            objtarget.Close()
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Runs the same walk as LexmarkGetCounters_sheets, but adds a line to _reportLines for every
    ''' row. It also adds up row counts into four totals by label and then appends four summary
    ''' lines. It returns the Mono total, or -1 if an exception escapes the walk. In that case the
    ''' row lines already added stay in _reportLines and no summary lines are written.
    ''' </summary>
    Public Function LexmarkGetCounters(Endereco As String, VerSNMP As String, Comunidade As String, Revenda As String, ClienteRevenda As String, Atualizacao As String, SerialNumber As String) As Integer

        Try
            Dim lexmarkGetCounters_PrintCount As Integer
            Dim packet As Object

            ' Prepare agent community based on version
            Dim Community As OctetString = New OctetString(Comunidade)

            ' Create a list of parameters for one of the data sets

            Dim objAgentParameters As AgentParameters = New AgentParameters(Community)

            Select Case VerSNMP.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    objAgentParameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    objAgentParameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    objAgentParameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            ' Get next value
            Dim objipaddress As IpAddress = New IpAddress(Endereco)
            Dim objtarget As UdpTarget = New UdpTarget(objipaddress, 161, 2000, 1)

            Dim pdu As Pdu = New Pdu(PduType.GetNext)

            Dim strOID As String = ResourceStrings.GetString(82562203)
            ' These four totals, plus lexmarkGetCounters_PrintCount, are filled only from rows
            ' whose label matches one of the pairs tested below.
            Dim Mono, Digit, Fax As Integer

            lexmarkGetCounters_PrintCount = 0
            Fax = 0
            Mono = 0
            Digit = 0


            While strOID.StartsWith(ResourceStrings.GetString(82562203))
                pdu.VbList.Add(strOID)
                packet = objtarget.Request(pdu, objAgentParameters)

                If packet.Pdu.VbList(0).Oid.ToString().StartsWith(ResourceStrings.GetString(82562203)) Then

                    Dim parts As String() = packet.Pdu.VbList(0).Oid.ToString().Split(".")
                    Dim ultimo As String = parts(parts.Count - 1)

                    Try
                        Dim cont As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562173) & ultimo)
                        Dim status As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562131) & ultimo)

                        Dim type As String = LexmarkCountersGetType(CInt(packet.Pdu.VbList(0).Value.ToString()), status)

                        ' The row line is added before the totals are updated. If one of the
                        ' Integer additions overflows, the row stays in the report but is missing
                        ' from the later totals.
                        _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, type, cont}))

                        ' Fax adds up the labels LexmarkCountersGetType returns for codes 34 and
                        ' 33. A row with status 5 gets a suffix, so it matches neither label and
                        ' is not counted.
                        If type.Equals(ResourceStrings.GetString(82413762)) Or type.Equals(ResourceStrings.GetString(82413749)) Then
                            Fax = Fax + cont
                        End If

                        ' The print total adds up the labels for codes 18 and 17.
                        If type.Equals(ResourceStrings.GetString(82543099)) Or type.Equals(ResourceStrings.GetString(82543085)) Then

                            lexmarkGetCounters_PrintCount = lexmarkGetCounters_PrintCount + cont
                        End If

                        ' Mono adds up the labels for codes 3 and 4. For example, code 3 with
                        ' status 2 adds its count here, but code 3 with status 5 does not.
                        If type.Equals(ResourceStrings.GetString(82413785)) Or type.Equals(ResourceStrings.GetString(82413814)) Then
                            Mono = Mono + cont
                        End If

                        ' Digit adds up the labels for codes 49 and 50.
                        If type.Equals(ResourceStrings.GetString(82413620)) Or type.Equals(ResourceStrings.GetString(82413636)) Then
                            Digit = Digit + cont
                        End If

                    Catch
                    End Try

                End If

                strOID = packet.Pdu.VbList(0).Oid.ToString()

                pdu.VbList.Clear()
            End While
            objtarget.Close()


            ' The four summary lines use the same format as the row lines. The print, fax and
            ' digit totals reuse the labels of codes 16, 32 and 48 as their type text.
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413821), Mono}))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82542654), lexmarkGetCounters_PrintCount}))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413769), Fax}))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), New Object() {Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413642), Digit}))


            ' Only the Mono total is returned; the other three totals reach the caller only
            ' through _reportLines.
            Return Mono

        Catch ex As Exception

            Return -1

        End Try


    End Function


    ''' <summary>
    ''' Turns a numeric counter type code into a label taken from the resource strings, and then
    ''' adjusts it using the status value typeId. For example, code 99 with status 2 is not in the
    ''' table, so it becomes the fallback prefix, then "99", the separator and "2".
    ''' </summary>
    Function LexmarkCountersGetType(Type As Integer, typeId As Integer) As String

        Dim retorno As String = String.Empty

        Select Case Type

            Case 1
                retorno = ResourceStrings.GetString(82562558)
                Exit Select
            Case 2
                retorno = ResourceStrings.GetString(82562531)
                Exit Select
            Case 3
                retorno = ResourceStrings.GetString(82413785)
                Exit Select
            Case 4
                retorno = ResourceStrings.GetString(82413814)
                Exit Select
            Case 5
                retorno = ResourceStrings.GetString(82562514)
                Exit Select
            Case 6
                retorno = ResourceStrings.GetString(82562503)
                Exit Select
            Case 7
                retorno = ResourceStrings.GetString(82562486)
                Exit Select
            Case 16
                retorno = ResourceStrings.GetString(82542654)
                Exit Select
            Case 17
                retorno = ResourceStrings.GetString(82543085)
                Exit Select
            Case 18
                retorno = ResourceStrings.GetString(82543099)
                Exit Select
            Case 32
                retorno = ResourceStrings.GetString(82413769)
                Exit Select
            Case 33
                retorno = ResourceStrings.GetString(82413749)
                Exit Select
            Case 34
                retorno = ResourceStrings.GetString(82413762)
                Exit Select
            Case 48
                retorno = ResourceStrings.GetString(82413642)
                Exit Select
            Case 49
                retorno = ResourceStrings.GetString(82413620)
                Exit Select
            Case 50
                retorno = ResourceStrings.GetString(82413636)
                Exit Select
            Case 64
                retorno = ResourceStrings.GetString(82562463)
                Exit Select
            Case 65
                retorno = ResourceStrings.GetString(82562443)
                Exit Select
            Case 66
                retorno = ResourceStrings.GetString(82562429)
                Exit Select
            Case 67
                retorno = ResourceStrings.GetString(82562412)
                Exit Select
            Case 80
                retorno = ResourceStrings.GetString(82562396)
                Exit Select
            Case 81
                retorno = ResourceStrings.GetString(82562375)
                Exit Select
            Case 90
                retorno = ResourceStrings.GetString(82562350)
                Exit Select
            Case 91
                retorno = ResourceStrings.GetString(82562325)
                Exit Select
            Case 92
                retorno = ResourceStrings.GetString(82562808)
                Exit Select
            Case 100
                retorno = ResourceStrings.GetString(82562799)
                Exit Select
            Case 101
                retorno = ResourceStrings.GetString(82562772)
                Exit Select
            Case 102
                retorno = ResourceStrings.GetString(82562749)
                Exit Select
            Case 103
                retorno = ResourceStrings.GetString(82562722)
                Exit Select
            Case 104
                retorno = ResourceStrings.GetString(82562699)
                Exit Select
            Case 105
                retorno = ResourceStrings.GetString(82562672)
                Exit Select
            Case 106
                retorno = ResourceStrings.GetString(82562649)
                Exit Select
            Case 107
                retorno = ResourceStrings.GetString(82562638)
                Exit Select
            Case 108
                retorno = ResourceStrings.GetString(82562615)
                Exit Select
            Case 109
                retorno = ResourceStrings.GetString(82562588)
                Exit Select
            Case 120
                retorno = ResourceStrings.GetString(82562564)
                Exit Select
            Case 121
                retorno = ResourceStrings.GetString(82563051)
                Exit Select
            Case 122
                retorno = ResourceStrings.GetString(82563038)
                Exit Select
            ' An unknown code keeps both the code and the status in its label, so unlisted types
            ' can still be told apart in the report.
            Case Else

                retorno = ResourceStrings.GetString(82563013) & Type.ToString() & ResourceStrings.GetString(82402613) & typeId.ToString()

                Exit Select
        End Select

        ' Code 1 is overridden by status: status 4 and status 5 each return a fixed label of their
        ' own, whatever the table chose.
        If Type.Equals(1) And typeId.Equals(4) Then
            Return ResourceStrings.GetString(82562994)
        Else
            If Type.Equals(1) And typeId.Equals(5) Then
                Return ResourceStrings.GetString(82562089)
            Else

                ' For every other code, status 5 appends a suffix to the label. This is why such
                ' rows fail the exact label checks in LexmarkGetCounters.
                If typeId.Equals(5) Then
                    retorno = retorno & ResourceStrings.GetString(82562973)
                End If


                Return retorno
            End If
        End If


    End Function


End Class
