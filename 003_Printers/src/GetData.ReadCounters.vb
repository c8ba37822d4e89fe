' Reads printer data over SNMP with SnmpSharpNet and records it in report lines, XML files and
' save calls. ReadCounters sends one Get for six values and turns them into a status text and a
' page total. It reads three more counters through QueryValueInt, adds four lines to _reportLines,
' passes supply OIDs to QueryTonerLevels, and then writes XML and an inventory report.
' RecordSupplyLevels turns one supply's level and capacity into a percentage, then both appends
' and saves it. ReadStatus is a shorter variant of the same flow, and RicohDirectAccounting
' rewrites a per-serial XML file while keeping its stored page count.
Imports System.IO
Imports System.Xml
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Callers must set _deviceName and _deviceSerial first, because they prefix every report line.
    ''' The address must parse as an IpAddress, and the lookup runs against the single agent on port
    ''' 161.
    ''' </summary>
    Private Sub ReadCounters(ByVal address As String, ByVal community As String, ByVal version As String, ByVal checkWaste As Boolean)
        Try
            ' DeviceHomolog is set at the start of every call, before any SNMP traffic, so it
            ' changes even when the device does not answer.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim result As Object
            Dim model As String
            Dim request As Pdu
            Dim dateNow, statusText As String
            Dim totalPages As Integer
            Dim statusCode As String
            Dim param As AgentParameters
            Dim description, brand, versionText, dateStamp As String

            'create target for SNMP agent
            Dim community_oct As New OctetString(community)
            ' The community string goes into AgentParameters now, and the protocol version is
            ' added by the Select below.
            param = New AgentParameters(community_oct)

            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82439333)
            ' Two format strings are used. dateNow goes to the report lines, the XML and the
            ' inventory report, while dateStamp goes only to the supply queries.
            dateNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied at the start of each read, so they hold only the current
            ' device's lines and must be consumed before the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' ToUpper and Trim make the Case comparison ignore case and surrounding spaces in the
            ' caller's value.
            versionText = version.ToUpper().Trim()
            ' The version reaches the agent only through param.Version. The packet put in result
            ' here is replaced by the reply from target.Request.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim Ip_oct As New IpAddress(address)
            ' The arguments are port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(Ip_oct, 161, 2000, 1)

            'Pdu class used for all requests
            request = New Pdu(PduType.Get)
            ' The order of these six OIDs fixes the reply indexes used below: 0 description, 1
            ' firstValue, 2 secondValue, 3 status code, 4 page total, 5 model.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82390088))

            Try
                ' Finally closes the UDP socket even when Request throws. An SnmpException raised
                ' here skips all processing and goes to the outer handler.
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try
            description = result.Pdu.VbList(0).Value.ToString()
            ' Brand is a fixed resource string rather than a value read from the device.
            brand = ResourceStrings.GetString(82408263)
            Dim firstValue As String = result.Pdu.VbList(1).Value.ToString()
            Dim secondValue As String = result.Pdu.VbList(2).Value.ToString()
            result.Pdu.VbList(4).Value.ToString()

            statusText = String.Empty
            ' The status code is matched as text against five resource strings.
            statusCode = result.Pdu.VbList(3).Value.ToString()
            ' A code matching none of the cases leaves statusText empty, and it is still
            ' passed on to SaveInventoryReport.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            model = result.Pdu.VbList(5).Value.ToString()

            Dim emptyValue1 As String = String.Empty
            Dim emptyValue2 As String = String.Empty
            Dim emptyValue3 As String = String.Empty

            ' CInt of a non-numeric reply throws InvalidCastException. That is not an
            ' SnmpException, so neither handler in this method catches it.
            totalPages = CInt(result.Pdu.VbList(4).Value.ToString())

            ' Each counter is fetched by its own QueryValueInt call with the same connection
            ' settings and a separate OID.
            Dim counter1 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82408471))
            Dim counter2 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82409131))
            Dim counter3 As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82409325))

            ' The four lines share the prefix of name, serial, dateNow and model joined by one
            ' separator, and differ only in the label before the value. For example, totalPages
            ' 1234 ends the first line with "1234".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counter3))

            ' totalPages is passed for both count arguments, so either count the callee uses is
            ' the same number. The two calls differ in their three OIDs and in the supply type.
            QueryTonerLevels(address, community, version, dateStamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, description, brand, _deviceSerial, model)
            QueryTonerLevels(address, community, version, dateStamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, description, brand, _deviceSerial, model)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. Either failure is logged as
            ' four _errorLog lines framed by the same separator and then flushed by GravaLogError.
            Try
                WriteXMLData(address, community, version, brand, description, model, dateNow)
                ' The empty strings and the two resource strings fill report slots that this read
                ' has no data for.
                SaveInventoryReport(_deviceName, _deviceSerial, dateNow, brand, description, model, emptyValue3, secondValue, statusText, emptyValue1, emptyValue2, address, firstValue, extraValue1, extraValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch er As SnmpException
            ' An SNMP failure logs the address and the message between separator lines, then
            ' flushes the log through GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & er.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one supply's description, maximum capacity and level through the three given OIDs. The
    ''' same OID may be passed for both capacity and level.
    ''' </summary>
    Private Sub RecordSupplyLevels(ByVal address As String, ByVal community As String, ByVal version As String, ByVal dateText As String, ByVal blackCount As Integer, ByVal colorCount As Integer, ByVal oidDescription As String, ByVal oidMaxCapacity As String, ByVal oidLevel As String, ByVal supplyType As String, ByVal color As String, ByVal description As String, ByVal brand As String, ByVal serial As String, ByVal model As String)
        Try
            Dim level As Integer
            Dim result As Object
            Dim param As AgentParameters
            Dim request As Pdu
            Dim supplyDescription As String
            Dim counter As Integer
            Dim versionText, readDate, emptyValue, reportedType, reportedColor As String
            Dim maxCapacity As Integer

            'create target for SNMP agent
            Dim community_oct As New OctetString(community)
            param = New AgentParameters(community_oct)

            readDate = dateText

            versionText = version.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim Ip_oct As New IpAddress(address)
            Dim target As New UdpTarget(Ip_oct, 161, 2000, 1)

            'Pdu class used for all requests
            request = New Pdu(PduType.Get)
            ' Added in this order, the reply indexes are 0 description, 1 maximum capacity, 2
            ' level.
            request.VbList.Add(oidDescription)
            request.VbList.Add(oidMaxCapacity)
            request.VbList.Add(oidLevel)

            Try
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try

            ' Any of the three black-like colour values selects blackCount, and every other colour
            ' selects colorCount.
            Dim isBlack As Boolean = color.Equals(_dh.Color_Black) Or color.Equals(_dh.Color_Black_K2) Or color.Equals(_dh.Color_Na)
            If isBlack Then
                counter = blackCount
            Else
                counter = colorCount
            End If

            supplyDescription = String.Empty

            ' Parsing, scaling and saving all sit inside this Try, so a bad value for one supply
            ' is traced and the caller goes on to the next one.
            Try
                supplyDescription = result.Pdu.VbList(0).Value.ToString()
                Dim partNumber As String = String.Empty
                emptyValue = String.Empty
                reportedType = supplyType
                reportedColor = color

                ' A non-numeric reply makes CInt throw here, and the inner Catch handles it.
                level = CInt(result.Pdu.VbList(2).Value.ToString())
                maxCapacity = CInt(result.Pdu.VbList(1).Value.ToString())

                ' When level equals maximum, the raw reading is kept and only capped at 100,
                ' as the toner calls pass one OID for both. From two OIDs, a positive reading
                ' equal to the maximum is full, so 80 of 80 gives 100. Other pairs are scaled
                ' to a percentage.
                Dim sameValue As Boolean = level.Equals(maxCapacity)
                If sameValue Then
                    level = level
                    ' When both OIDs are the same, a reading of 60 stays 60 and 150 becomes 100. A
                    ' reading of 0 against a maximum of 0 takes this branch and stays 0, so it
                    ' never divides by zero.
                    Dim overHundred As Boolean = level > 100 Or (level > 0 And Not oidLevel.Equals(oidMaxCapacity))
                    If overHundred Then
                        level = 100
                    End If
                Else
                    ' CInt rounds half to even. A level of 40 of 80 gives 50, and 1 of 8 gives
                    ' 12.5, which becomes 12. A non-zero level over a maximum of 0 gives an
                    ' infinite Double, which makes CInt throw OverflowException, and the inner
                    ' Catch handles it.
                    level = CInt(level / maxCapacity * 100)
                End If

                ' Field order is name, serial, date, model, counter, supply description, an empty
                ' slot, an empty part number, type, level percentage, colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(counter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & emptyValue & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & reportedType & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & reportedColor)

                SaveSupplyLevel(_deviceName, serial, readDate, description, brand, model, reportedType, reportedColor, supplyDescription, counter, emptyValue, level)

            Catch ex As Exception
                ' Three trace entries share one header built from description and model. They
                ' carry the supply and colour, then the device, then the exception message.
                ' Nothing is rethrown.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & description & ResourceStrings.GetString(82413855) & model, ResourceStrings.GetString(82438937) & supplyDescription & ResourceStrings.GetString(82414465) & color)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & description & ResourceStrings.GetString(82413855) & model, ResourceStrings.GetString(82439418) & description & ResourceStrings.GetString(82414465) & model)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & description & ResourceStrings.GetString(82413855) & model, ex.Message)
            End Try

        Catch er As SnmpException
            ' SNMP failures in this method go only to _logger, not to _errorLog, and GravaLogError
            ' is not called.
            _logger.TraceLog(ResourceStrings.GetString(82349908), ResourceStrings.GetString(82439368) & er.Message)
        End Try
    End Sub

#Region "DirectAccounting"

    ''' <summary>
    ''' Rewrites the XML file named after DeviceSerial with the given device fields. It carries over
    ''' the page count from the file's previous contents when that count can be read.
    ''' </summary>
    Public Sub RicohDirectAccounting(ByVal DeviceSerial As String, ByVal DeviceModel As String, ByVal HostName As String, ByVal Endereco As String, ByVal Color As String)
        Try

            Dim doc As XmlDocument
            Dim tw As XmlTextWriter
            Dim numeroDePaginas As String

            'Verificar se a pasta existe. Se não tiver, cria.
            Dim folderExists As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82349884)).Equals(False)
            If (folderExists) Then
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82349841))
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82346217))
                System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82346183))
            End If

            numeroDePaginas = String.Empty

            'Ajustar as Cores
            Dim VerificaBlack As Boolean = Color.ToLower.Equals(ResourceStrings.GetString(82443000))
            If VerificaBlack Then
                Color = ResourceStrings.GetString(82391804)
            End If

            Dim VerificaBlack_ As Boolean = Color.ToLower.Equals(ResourceStrings.GetString(82439336))
            If VerificaBlack_ Then
                Color = ResourceStrings.GetString(82391796)
            End If

            'Fazer um Load no XML e retornar o número de páginas; se não conseguir, fica vazio
            Try

                doc = New XmlDocument
                ' With no resolver, Load does not fetch external resources such as DTDs referenced
                ' by the file.
                doc.XmlResolver = Nothing
                ' This path is the same one written below, so the previous contents of the file
                ' are read before it is overwritten.
                doc.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82346130) & DeviceSerial & ResourceStrings.GetString(82414409))

                ' A missing file or a missing node throws. The Catch then logs it and
                ' numeroDePaginas stays empty, so an empty page count is written.
                numeroDePaginas = doc.SelectSingleNode(ResourceStrings.GetString(82414402)).SelectSingleNode(ResourceStrings.GetString(82414792)).InnerText

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82346093), ResourceStrings.GetString(82391709) & ex.Message)
            End Try

            ' The writer creates or truncates the file at the path just read.
            tw = New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82346130) & DeviceSerial & ResourceStrings.GetString(82414409), Nothing)
            tw.WriteStartDocument()
            ' Formatting is set before the first element is written, so the whole body is
            ' indented.
            tw.Formatting = Formatting.Indented
            tw.WriteStartElement(ResourceStrings.GetString(82414402))
            tw.WriteElementString(ResourceStrings.GetString(82391652), DeviceModel)
            tw.WriteElementString(ResourceStrings.GetString(82414828), DeviceSerial)
            tw.WriteElementString(ResourceStrings.GetString(82391635), HostName)
            tw.WriteElementString(ResourceStrings.GetString(82391628), Endereco)
            tw.WriteElementString(ResourceStrings.GetString(82391613), Color)
            ' The root and page-count element names match the ones read above, so each run reads
            ' back the count the previous run stored.
            tw.WriteElementString(ResourceStrings.GetString(82414792), numeroDePaginas)
            tw.WriteEndElement()
            tw.Close()

        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82346093), ResourceStrings.GetString(82391607) & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Sends one Get for six values and saves one report line plus XML and inventory data. Only
    ''' _reportLines is reset here, so _detailLines keeps whatever is already in it.
    ''' </summary>
    Private Sub ReadStatus(ByVal address As String, ByVal community As String, ByVal version As String)
        Try
            Dim result As Object
            Dim request As Pdu
            Dim param As AgentParameters
            Dim dateNow, versionText As String
            Dim descriptionWords As String()

            'create target for SNMP agent
            Dim community_oct As New OctetString(community)
            param = New AgentParameters(community_oct)

            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82439333)
            dateNow = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            versionText = version.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim Ip_oct As New IpAddress(address)
            Dim target As New UdpTarget(Ip_oct, 161, 2000, 1)

            'Pdu class used for all requests
            request = New Pdu(PduType.Get)
            ' Reply indexes follow this order. Index 0 gives the description and its first word,
            ' index 1 fills the model slot, and index 5 follows the same label that ReadCounters
            ' uses for the page total.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82345987))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try

            ' Splitting on spaces always yields at least one element, so descriptionWords(0)
            ' exists even for an empty description. For "Alpha Beta 300", "Alpha" is passed as the
            ' brand.
            descriptionWords = result.Pdu.VbList(0).Value.ToString().Split(" "c)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & result.Pdu.VbList(1).Value.ToString() & ResourceStrings.GetString(82436922) & result.Pdu.VbList(5).Value.ToString())

            Try
                ' Compared with ReadCounters, index 2 fills the slot that ReadCounters leaves
                ' empty, index 4 takes secondValue's slot, and index 3 takes firstValue's slot.
                ' The status slot is left empty.
                WriteXMLData(address, community, version, descriptionWords(0), result.Pdu.VbList(0).Value.ToString(), result.Pdu.VbList(1).Value.ToString(), dateNow)
                ' The arguments are positional, so each VbList index has to line up with the
                ' parameter order of SaveInventoryReport.
                SaveInventoryReport(_deviceName, _deviceSerial, dateNow, descriptionWords(0), result.Pdu.VbList(0).Value.ToString(), result.Pdu.VbList(1).Value.ToString(), result.Pdu.VbList(2).Value.ToString(), result.Pdu.VbList(4).Value.ToString(), String.Empty, String.Empty, String.Empty, address, result.Pdu.VbList(3).Value.ToString(), extraValue1, extraValue2)
            Catch ex As Exception
                ' The logging matches ReadCounters: separator, timestamped message, timestamped
                ' exception text, separator, then GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch er As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP failure message differs from the one in ReadCounters, so the log shows
            ' which read failed.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & er.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

End Class
