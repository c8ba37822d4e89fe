' Polls a printer over SNMP and records its identity, counters and supply levels. PollPrinter2
' sends one Get request for six values, builds a report line in _reportLines, resolves the serial
' number, then hands the readings to HP_TonerOnly_Black_SNMP, WriteXMLData and
' SaveInventoryReport. The three Store methods each read one supply's description, serial, maximum
' and current level through QueryValueText and QueryValueInt. Each turns those readings into a
' percentage by its own rule, appends a line to _detailLines and calls SaveSupplyLevel. Errors are
' logged instead of rethrown: through _errorLog and GravaLogError in the poll, and through
' _logger.TraceLog in the supply methods.
Imports System.Net
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports System.Text
Imports SnmpSharpNet
Imports System.Management
Partial Public Class GetData

    ''' <summary>
    ''' comp_reading is used as the SNMP community string and snmp_type chooses the protocol
    ''' version. Only SnmpException is caught at this level, so other failures while reading the
    ''' reply leave the method to the caller.
    ''' </summary>
    Private Sub PollPrinter2(ByVal hostIp As String, ByVal comp_reading As String, ByVal snmp_type As String)
        Try
            Dim result As Object
            Dim pkt As Pdu
            Dim varList As String
            Dim startTime As String
            Dim printerType As String
            Dim empCodigo As Integer

            ' SNMP community name
            Dim community As New OctetString(comp_reading)

            ' Define agent parameters class
            Dim paramCQ As New AgentParameters(community)

            'seta os valores conforme manual fornecido
            Dim OID_ColorType As String = ResourceStrings.GetString(82439336)
            Dim OID_SupplieClass As String = ResourceStrings.GetString(82439333)

            ' Get current time
            startTime = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            ' Cleared at the start of each poll, so the list holds only the line added below for
            ' this printer and any earlier contents are discarded.
            _reportLines.Clear()

            'defines o tipo de versao SNMP
            Select Case snmp_type.ToUpper.Trim
                ' The match ignores case and surrounding spaces, and a value matching no case
                ' leaves paramCQ at its default version. Only the Version set here shapes the
                ' request, because result is reassigned from the return of target.Request below.
                Case "V1"
                    paramCQ.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2C"
                    paramCQ.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    paramCQ.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' Targets UDP port 161 with a 2000 ms timeout and one retry. SnmpSharpNet.IpAddress
            ' parses hostIp and is cast to System.Net.IPAddress for the constructor.
            Dim target As New UdpTarget(CType(New SnmpSharpNet.IpAddress(hostIp), System.Net.IPAddress), 161, 2000, 1)
            pkt = New Pdu(PduType.Get)
            ' The order of these Add calls fixes the VbList indexes read below: 0 is Color, 1 the
            ' serial, 2 PrintName and 5 empCodigo, while 3 and 4 go to SaveInventoryReport.
            ' Reordering them shifts every field.
            pkt.VbList.Add(ResourceStrings.GetString(82412720))
            pkt.VbList.Add(ResourceStrings.GetString(82392063))
            pkt.VbList.Add(ResourceStrings.GetString(82392030))
            pkt.VbList.Add(ResourceStrings.GetString(82391976))
            pkt.VbList.Add(ResourceStrings.GetString(82439209))
            pkt.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                ' Request waits for a reply or until the timeout and retry are used up. The
                ' Finally closes the socket either way, so a thrown SnmpException still releases
                ' it before the outer Catch runs.
                result = target.Request(pkt, paramCQ)
            Finally
                target.Close()
            End Try

            'quando é trabalhado impressão WSD este valor vem no modo HEXA
            'convertido para plain text
            Dim PrintName As String = HexToString(result.VbList.Item(2).Value.ToString _
                                  .Replace("Value", String.Empty) _
                                  .Replace(" = ", String.Empty) _
                                  .Replace("OctetString: ", String.Empty))

            printerType = ResourceStrings.GetString(82433432)

            ' The report line joins device name, device serial, start time and the serial reading
            ' at index 1 with one resource separator, then appends the value at index 5 after a
            ' different separator.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                             startTime & ResourceStrings.GetString(82438990) & result.VbList.Item(1).Value.ToString & _
                             ResourceStrings.GetString(82436922) & result.VbList.Item(5).Value.ToString)

            Dim Color As String = result.VbList.Item(0).Value.ToString

            ' CInt throws InvalidCastException if the value at index 5 is not numeric text. That
            ' is not an SnmpException, so it leaves this method.
            empCodigo = CInt(result.VbList.Item(5).Value.ToString)

            'captura o número de série da impressora
            varList = result.VbList.Item(1).Value.ToString

            'serial number via snmp
            If varList.Length < 10 Then
                ' A serial reading shorter than 10 characters is replaced by a separate query to
                ' another OID. The prefixes the reply text may carry are stripped in order and the
                ' rest goes through HexToString. For example, a 6-character reading triggers this
                ' fallback, while a 12-character one is kept as is.
                varList = HexToString(QueryValueText(hostIp, comp_reading, snmp_type, ResourceStrings.GetString(82368311)) _
                                                           .Replace("Value", String.Empty) _
                                                           .Replace(" = ", String.Empty) _
                                                           .Replace("OctetString: ", String.Empty) _
                                                           .Replace("STRING: ", String.Empty) _
                                                           .Replace("OctetString:", String.Empty))
            End If

            ' Supply readings happen before the export and save below, so they run even if those
            ' steps fail. empCodigo is passed for both counter parameters.
            HP_TonerOnly_Black_SNMP(hostIp, comp_reading, snmp_type, _deviceName, _deviceSerial, Color, varList, empCodigo, empCodigo)

            Try
                ' The export runs first. If it throws, SaveInventoryReport is skipped and only the
                ' error log is written.
                WriteXMLData(hostIp, comp_reading, snmp_type, printerType, result.VbList.Item(0).Value.ToString, varList, startTime)

                ' The inventory record takes indexes 4 and 3 of the reply, the resolved serial
                ' varList, and the color-type and supply-class OIDs read at the top. Three fields
                ' are sent as empty strings.
                SaveInventoryReport(_deviceName, _deviceSerial, startTime, printerType, result.VbList.Item(0).Value.ToString, _
                                  varList, PrintName, result.VbList.Item(4).Value.ToString, String.Empty, String.Empty, String.Empty, _
                                  hostIp, result.VbList.Item(3).Value.ToString, OID_ColorType, OID_SupplieClass)
            Catch ex As Exception
                ' The log block opens and closes with the same resource line and is written out by
                ' GravaLogError at once, so each printer's failure is persisted separately.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This block also records hostIp, so the printer whose SNMP exchange failed can be
            ' identified in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " Erro ao carregar dados via SNMP")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & ResourceStrings.GetString(82413964) & hostIp)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one supply and stores its level as current divided by maximum, as a whole percentage.
    ''' DescSupp, MaxSupp, AddsSupp and SerialSupp are OIDs queried one by one, while ClassSupp and
    ''' ColorSupp are stored as given. An empty SerialSupp skips the serial query and leaves the
    ''' stored serial empty.
    ''' </summary>
    Private Sub StoreTonerPercent(ByVal hostIp As String, ByVal comp_reading As String, ByVal snmp_type As String, _
                             ByVal Color As String, ByVal BlackCounter As Integer, ByVal ColorCounter As Integer, _
                             ByVal DescSupp As String, ByVal MaxSupp As String, ByVal AddsSupp As String, ByVal SerialSupp As String, _
                             ByVal ClassSupp As String, ByVal ColorSupp As String, ByVal Modelo As String, ByVal brand As String, _
                             ByVal Ip As String, ByVal SerialNumber As String)
        Try
            Dim AddSupply As String
            Dim SuppValueSNMP, Percentual, Emp_code As Integer
            Dim SuppValueSN As String
            Dim MaximumSuppSNMP As Integer
            Dim ColorSupply, tonerSuppClass, preLocCount As String

            ' Black, the K2 black and the not-applicable color take the black counter; every other
            ' color takes the color counter. Or evaluates all three Equals calls. ColorSupp must
            ' not be Nothing, since the NullReferenceException would be thrown outside the inner
            ' Try and is not an SnmpException.
            If ColorSupp.Equals(_dh.Color_Black) Or ColorSupp.Equals(_dh.Color_Black_K2) Or ColorSupp.Equals(_dh.Color_Na) Then
                Emp_code = BlackCounter
            Else
                Emp_code = ColorCounter
            End If

            ' Defaults are set before the queries so the Catch below can log AddSupply even when
            ' the first query failed. preLocCount stays empty and only fills its slot in the
            ' detail line.
            AddSupply = String.Empty
            SuppValueSN = String.Empty
            preLocCount = String.Empty
            MaximumSuppSNMP = 0
            SuppValueSNMP = 0
            Percentual = 0
            ColorSupply = ColorSupp
            tonerSuppClass = ClassSupp

            Try
                AddSupply = QueryValueText(hostIp, comp_reading, snmp_type, DescSupp).Replace(","c, "-"c)

                If SerialSupp <> String.Empty Then
                    ' The prefixes the reply may carry are stripped, one resource string is
                    ' replaced by another, and the remainder goes through HexToString, the same
                    ' decoding PollPrinter2 applies to its fallback serial.
                    SuppValueSN = HexToString(QueryValueText(hostIp, comp_reading, snmp_type, SerialSupp) _
                                              .Replace("OctetString: ", String.Empty) _
                                              .Replace("Value", String.Empty) _
                                              .Replace("STRING: ", String.Empty) _
                                              .Replace("OctetString:", String.Empty) _
                                              .Replace(" = ", String.Empty) _
                                              .Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
                End If

                MaximumSuppSNMP = QueryValueInt(hostIp, comp_reading, snmp_type, MaxSupp)
                SuppValueSNMP = QueryValueInt(hostIp, comp_reading, snmp_type, AddsSupp)

                'analisa a validade do contador
                If MaximumSuppSNMP < 0 Or SuppValueSNMP < 0 Then
                    ' A negative reading on either side is stored as the percentage itself,
                    ' without division. For example, a current level of -3 is stored as -3, and a
                    ' negative maximum with a current of 40 stores 40.
                    Percentual = SuppValueSNMP
                Else
                    ' Integer / yields a Double, and CInt rounds to nearest with halves to even.
                    ' Current 750 of maximum 3000 gives 25, and 37 of 150 gives 24.67, stored as
                    ' 25. A maximum of zero gives infinity or NaN, so CInt throws
                    ' OverflowException and the inner Catch logs it instead of saving.
                    Percentual = CInt(SuppValueSNMP / MaximumSuppSNMP * 100)
                End If

                ' The detail line holds eleven fields in this order. The layout is identical in
                ' all three Store methods, so a change to it has to be made in each.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Ip & ResourceStrings.GetString(82438990) & _
                                 Color & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & _
                                 Emp_code & ResourceStrings.GetString(82438990) & AddSupply & ResourceStrings.GetString(82438990) & _
                                 SuppValueSN & ResourceStrings.GetString(82438990) & preLocCount & ResourceStrings.GetString(82438990) & _
                                 tonerSuppClass & ResourceStrings.GetString(82438990) & Percentual & ResourceStrings.GetString(82438990) & _
                                 ColorSupply)

                ' Saving comes after the line is added, so a failing save still leaves the detail
                ' line in place, and the failure is handled by the Catch below.
                SaveSupplyLevel(_deviceName, Ip, Color, Modelo, brand, SerialNumber, tonerSuppClass, ColorSupply, AddSupply, _
                                 Emp_code, SuppValueSN, Percentual)
            Catch ex As Exception
                ' Three trace entries share one heading of model and serial: the supply
                ' description with its color, the model and serial again, then the exception
                ' message. AddSupply is still empty here if the description query was the one that
                ' failed.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82438937) & AddSupply & ResourceStrings.GetString(82414465) & ColorSupp)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & SerialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SnmpException:", ResourceStrings.GetString(82439368) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as StoreTonerPercent, but stores a status flag instead of a ratio,
    ''' decided only by the current reading.
    ''' </summary>
    Private Sub StoreTonerStatus(ByVal hostIp As String, ByVal comp_reading As String, ByVal snmp_type As String, _
                             ByVal Color As String, ByVal BlackCounter As Integer, ByVal ColorCounter As Integer, _
                             ByVal DescSupp As String, ByVal MaxSupp As String, ByVal AddsSupp As String, ByVal SerialSupp As String, _
                             ByVal ClassSupp As String, ByVal ColorSupp As String, ByVal Modelo As String, ByVal brand As String, _
                             ByVal Ip As String, ByVal SerialNumber As String)
        Try
            Dim AddSupply As String
            Dim Percentual, Emp_code As Integer
            Dim SuppValueSN, ColorSupply, tonerSuppClass, preLocCount As String
            Dim SuppValueSNMP As Integer

            If ColorSupp.Equals(_dh.Color_Black) Or ColorSupp.Equals(_dh.Color_Black_K2) Or ColorSupp.Equals(_dh.Color_Na) Then
                Emp_code = BlackCounter
            Else
                Emp_code = ColorCounter
            End If

            AddSupply = String.Empty
            SuppValueSN = String.Empty
            preLocCount = String.Empty
            SuppValueSNMP = 0
            Percentual = 0
            ColorSupply = ColorSupp
            tonerSuppClass = ClassSupp

            Try
                AddSupply = QueryValueText(hostIp, comp_reading, snmp_type, DescSupp).Replace(","c, "-"c)

                If SerialSupp <> String.Empty Then
                    SuppValueSN = HexToString(QueryValueText(hostIp, comp_reading, snmp_type, SerialSupp) _
                                              .Replace("OctetString: ", String.Empty) _
                                              .Replace("Value", String.Empty) _
                                              .Replace("STRING: ", String.Empty) _
                                              .Replace("OctetString:", String.Empty) _
                                              .Replace(" = ", String.Empty) _
                                              .Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
                End If

                ' The maximum is still queried but its value is not kept. A failure in this
                ' request still sends control to the Catch and skips saving.
                QueryValueInt(hostIp, comp_reading, snmp_type, MaxSupp)
                SuppValueSNMP = QueryValueInt(hostIp, comp_reading, snmp_type, AddsSupp)

                ' A reading of exactly -3 is stored as 99. Any other value, including an actual
                ' level such as 40, is stored as 1.
                If SuppValueSNMP.Equals(-3) Then
                    Percentual = 99
                Else
                    Percentual = 1
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Ip & ResourceStrings.GetString(82438990) & _
                                 Color & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & _
                                 Emp_code & ResourceStrings.GetString(82438990) & AddSupply & ResourceStrings.GetString(82438990) & _
                                 SuppValueSN & ResourceStrings.GetString(82438990) & preLocCount & ResourceStrings.GetString(82438990) & _
                                 tonerSuppClass & ResourceStrings.GetString(82438990) & Percentual & ResourceStrings.GetString(82438990) & _
                                 ColorSupply)

                SaveSupplyLevel(_deviceName, Ip, Color, Modelo, brand, SerialNumber, tonerSuppClass, ColorSupply, AddSupply, _
                                 Emp_code, SuppValueSN, Percentual)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82438937) & AddSupply & ResourceStrings.GetString(82414465) & ColorSupp)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & SerialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SnmpException:", ResourceStrings.GetString(82439368) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Works like StoreTonerPercent, except that the supply serial is stored as the raw reply text
    ''' without prefix stripping or HexToString, and the percentage is always computed by division.
    ''' </summary>
    Private Sub StoreTonerRatio(ByVal hostIp As String, ByVal comp_reading As String, ByVal snmp_type As String, _
                              ByVal Color As String, ByVal BlackCounter As Integer, ByVal ColorCounter As Integer, _
                              ByVal DescSupp As String, ByVal MaxSupp As String, ByVal AddsSupp As String, ByVal SerialSupp As String, _
                              ByVal ClassSupp As String, ByVal ColorSupp As String, ByVal Modelo As String, ByVal brand As String, _
                              ByVal Ip As String, ByVal SerialNumber As String)
        Try
            Dim AddSupply As String
            Dim Emp_code As Integer
            Dim SuppValueSN As String
            Dim Percentual, MaximumSuppSNMP, SuppValueSNMP As Integer
            Dim ColorSupply, tonerSuppClass, preLocCount As String

            If ColorSupp.Equals(_dh.Color_Black) Or ColorSupp.Equals(_dh.Color_Black_K2) Or ColorSupp.Equals(_dh.Color_Na) Then
                Emp_code = BlackCounter
            Else
                Emp_code = ColorCounter
            End If

            AddSupply = String.Empty
            SuppValueSN = String.Empty
            preLocCount = String.Empty
            MaximumSuppSNMP = 0
            SuppValueSNMP = 0
            Percentual = 0
            ColorSupply = ColorSupp
            tonerSuppClass = ClassSupp

            Try
                AddSupply = QueryValueText(hostIp, comp_reading, snmp_type, DescSupp).Replace(","c, "-"c)

                If SerialSupp <> String.Empty Then
                    SuppValueSN = QueryValueText(hostIp, comp_reading, snmp_type, SerialSupp)
                End If

                MaximumSuppSNMP = QueryValueInt(hostIp, comp_reading, snmp_type, MaxSupp)
                SuppValueSNMP = QueryValueInt(hostIp, comp_reading, snmp_type, AddsSupp)

                ' Negative readings are divided like any other: with maximum 200 and current -2
                ' the stored value is -1. A zero maximum makes CInt throw, and the inner Catch
                ' logs the supply instead of saving it.
                Percentual = CInt(SuppValueSNMP / MaximumSuppSNMP * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & Ip & ResourceStrings.GetString(82438990) & _
                                 Color & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & _
                                 Emp_code & ResourceStrings.GetString(82438990) & AddSupply & ResourceStrings.GetString(82438990) & _
                                 SuppValueSN & ResourceStrings.GetString(82438990) & preLocCount & ResourceStrings.GetString(82438990) & _
                                 tonerSuppClass & ResourceStrings.GetString(82438990) & Percentual & ResourceStrings.GetString(82438990) & _
                                 ColorSupply)

                SaveSupplyLevel(_deviceName, Ip, Color, Modelo, brand, SerialNumber, tonerSuppClass, ColorSupply, AddSupply, _
                                 Emp_code, SuppValueSN, Percentual)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82438937) & AddSupply & ResourceStrings.GetString(82414465) & ColorSupp)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & SerialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & SerialNumber, _
                                 ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog("SnmpException:", ResourceStrings.GetString(82439368) & ex.Message)
        End Try

    End Sub

End Class
