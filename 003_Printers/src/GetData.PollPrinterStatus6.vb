' Polls one printer over SNMP with a single Get request for a fixed list of OIDs, then turns the
' response into report lines, supply detail lines and database writes. After the request, the
' response is read strictly by position: identity fields and counters come first, then eleven
' supply entries. Each supply entry is a text field followed by two numeric fields whose ratio
' gives a percentage. _reportLines and _detailLines are class-level lists that this method clears
' and refills, so after a call they describe only this poll. Each supply entry has its own guard,
' so one bad entry is logged and skipped without stopping the rest; alerts and events are then
' gathered and the XML output and inventory record are written. SnmpException anywhere in the body
' is written to _errorLog, while other errors raised while reading the basic fields leave the
' method.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' address is parsed into the SNMP peer, community becomes the read community, and strVersion
    ''' picks the protocol version. Nothing is returned: results go into the shared line lists, the
    ''' save calls, Alertas, Eventos and the XML output.
    ''' </summary>
    Private Sub PollPrinterStatus6(ByVal address As String, ByVal community As String, ByVal strVersion As String, ByVal extended As Boolean)
        Try
            ' Each checkpoint trace in this method uses the same first argument and a different
            ' second one, so the last checkpoint in the log shows how far a poll got before it
            ' stopped.
            _logger.TraceLog(ResourceStrings.GetString(82369553), ResourceStrings.GetString(82379739))

            Dim TrsNumeroSerie As String
            Dim TrsModeloEquipHrString As String
            Dim pduRequest As Pdu
            ' Declared without a type, so it is an Object. Every objVersion.Pdu.VbList(...) access
            ' below is resolved at run time, and a wrong member or index only fails when that line
            ' executes.
            Dim objVersion = Nothing
            Dim kitName As String
            Dim kitKitKey As String
            Dim kitColorDesc As String
            Dim kitSerial As String
            Dim objResult As Integer
            Dim tempDatSubstrArr() As String
            Dim TrsTIMESTAMP As String
            Dim kitColor As String
            Dim numSerie As String
            Dim kitQtUse As Integer
            Dim TrsSerial As String
            Dim TrsCodProd As String
            Dim TimeStampInicio As String
            Dim estado As String
            Dim param As AgentParameters
            Dim TrsCount As Integer
            Dim versionSNMP As String
            Dim codProduto As String

            ' Create SNMP parameter object
            Dim octets As New OctetString(community)
            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form; the version is set on param afterwards, in the Select below.
            param = New AgentParameters(octets)
            ' These two resource values are used only as the last two arguments of
            ' SaveInventoryReport.
            Dim strUsuarioProprioSistema As String = ResourceStrings.GetString(82443000)
            Dim strIdentificadormodulocentralaplicacao As String = ResourceStrings.GetString(82437233)

            ' The two timestamps use different formats and call DateTime.Now separately, so they
            ' can differ across a second boundary. TimeStampInicio goes to the report lines, XML
            ' and SaveInventoryReport; TrsTIMESTAMP goes to the detail lines and SaveSupplyLevel.
            TimeStampInicio = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            TrsTIMESTAMP = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields that outlive this call. Clearing them first keeps lines
            ' from an earlier device out of this poll's output, and it happens before the request,
            ' so a failed request leaves them empty.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match against the version resources ignore case
            ' and surrounding spaces in the caller's value.
            versionSNMP = strVersion.ToUpper.Trim

            ' There is no Case Else, so a value that matches none of the three cases leaves
            ' param.Version as it was when param was constructed.
            Select Case versionSNMP
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    objVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    objVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    objVersion = New SnmpV3Packet
            End Select

            ' Construct target
            Dim peer As New IpAddress(address)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry, so an unreachable
            ' printer costs a few seconds before the request fails.
            Dim target As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            ' A Get PDU fetches exactly the listed OIDs in one round trip, and the response keeps
            ' their order.
            pduRequest = New Pdu(PduType.Get)

            ' Response values are read by position, VbList(n) being the (n+1)th OID added here.
            ' The OID added just below is VbList(1), and the one ten lines down is VbList(9),
            ' TrsCount. Inserting, removing or reordering any of these lines shifts every index
            ' used later in the method.
            pduRequest.VbList.Add(ResourceStrings.GetString(82365051))
            pduRequest.VbList.Add(ResourceStrings.GetString(82392063))
            pduRequest.VbList.Add(ResourceStrings.GetString(82392030))
            pduRequest.VbList.Add(ResourceStrings.GetString(82391976))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439209))
            pduRequest.VbList.Add(ResourceStrings.GetString(82397990))
            pduRequest.VbList.Add(ResourceStrings.GetString(82398015))
            pduRequest.VbList.Add(ResourceStrings.GetString(82436139))
            pduRequest.VbList.Add(ResourceStrings.GetString(82401073))
            pduRequest.VbList.Add(ResourceStrings.GetString(82365557))
            pduRequest.VbList.Add(ResourceStrings.GetString(82365784))
            pduRequest.VbList.Add(ResourceStrings.GetString(82365748))
            pduRequest.VbList.Add(ResourceStrings.GetString(82366053))
            pduRequest.VbList.Add(ResourceStrings.GetString(82366001))
            pduRequest.VbList.Add(ResourceStrings.GetString(82366089))
            pduRequest.VbList.Add(ResourceStrings.GetString(82370045))
            pduRequest.VbList.Add(ResourceStrings.GetString(82369992))
            pduRequest.VbList.Add(ResourceStrings.GetString(82365557))
            pduRequest.VbList.Add(ResourceStrings.GetString(82365557))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442369))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442339))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442309))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442279))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442745))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442715))
            pduRequest.VbList.Add(ResourceStrings.GetString(82437954))
            pduRequest.VbList.Add(ResourceStrings.GetString(82437924))
            pduRequest.VbList.Add(ResourceStrings.GetString(82437894))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442932))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442902))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442856))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442826))
            pduRequest.VbList.Add(ResourceStrings.GetString(82442754))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443236))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443206))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443134))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443088))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443058))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443498))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443468))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443438))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443366))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443320))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443290))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443730))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443700))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443670))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443584))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443557))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443526))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443952))
            pduRequest.VbList.Add(ResourceStrings.GetString(82443925))
            pduRequest.VbList.Add(ResourceStrings.GetString(82400819))
            pduRequest.VbList.Add(ResourceStrings.GetString(82400788))
            pduRequest.VbList.Add(ResourceStrings.GetString(82401257))

            Try
                ' The Finally closes the UDP target whether or not Request succeeds. A failure
                ' still propagates to the outer handler after the socket is released, and on
                ' success objVersion is replaced by the response packet.
                objVersion = target.Request(pduRequest, param)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82369553), ResourceStrings.GetString(82379712))

            ' Product code and model text come from fixed resources, not from the device. They are
            ' passed unchanged to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            codProduto = ResourceStrings.GetString(82364652)
            TrsModeloEquipHrString = ResourceStrings.GetString(82361010)
            ' TrsSerial is the serial reported by the printer itself, as opposed to _deviceSerial.
            ' Both appear side by side in every report and detail line.
            TrsSerial = objVersion.Pdu.VbList(1).Value.ToString()
            Dim TrsfirmwareVersion As String = objVersion.Pdu.VbList(3).Value.ToString()
            Dim manufacturer As String = objVersion.Pdu.VbList(4).Value.ToString()
            ' Model and name are passed to HexToString after a resource-defined substring is
            ' removed from the raw value; only the cleaned text is stored.
            Dim model As String = HexToString(objVersion.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printerName As String = HexToString(objVersion.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Position 8 must contain at least one ';'. Without it, tempDatSubstrArr2(1) throws
            ' outside any handler that catches it. Only infoTempArr(0) is used later, for
            ' SaveInventoryReport.
            Dim tempDatSubstrArr2() As String = objVersion.Pdu.VbList(8).Value.ToString().Split(";"c)
            ' Example: a position-8 value "a;b,c;d" splits into "a", "b,c" and "d", so infoTempArr
            ' becomes "b" and "c".
            Dim infoTempArr() As String = tempDatSubstrArr2(1).Split(","c)

            _logger.TraceLog(ResourceStrings.GetString(82369553), ResourceStrings.GetString(82379703))

            ' Each counter goes through CInt on the value's text. A non-numeric reply throws
            ' InvalidCastException, which the outer SnmpException handler does not catch, so the
            ' whole poll leaves the method here.
            TrsCount = CInt(objVersion.Pdu.VbList(9).Value.ToString())
            Dim qtTtlPages As Integer = CInt(objVersion.Pdu.VbList(10).Value.ToString())
            kitQtUse = CInt(objVersion.Pdu.VbList(11).Value.ToString())
            Dim nFaxes As Integer = CInt(objVersion.Pdu.VbList(12).Value.ToString())
            Dim heartBeatTime As Integer = CInt(objVersion.Pdu.VbList(13).Value.ToString())
            Dim upTime As Integer = CInt(objVersion.Pdu.VbList(14).Value.ToString())
            ' Sum of two device counters; for example 1200 and 300 give 1500 in the last report
            ' line.
            Dim totalPaginas As Integer = CInt(objVersion.Pdu.VbList(15).Value.ToString()) + CInt(objVersion.Pdu.VbList(16).Value.ToString())

            _logger.TraceLog(ResourceStrings.GetString(82369553), ResourceStrings.GetString(82379679))

            estado = objVersion.Pdu.VbList(7).Value.ToString()

            ' All seven report lines share one prefix: device name, configured serial,
            ' TimeStampInicio and printer serial, joined by the same separator resource. Each line
            ' then adds its own label resource and one value, so every metric becomes a separate
            ' line in a fixed order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82436922) & TrsCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82443894) & qtTtlPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82443870) & kitQtUse)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82380222) & nFaxes)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82380196) & heartBeatTime)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82380239) & upTime)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStampInicio & ResourceStrings.GetString(82438990) & TrsSerial & ResourceStrings.GetString(82437485) & totalPaginas)

            _logger.TraceLog(ResourceStrings.GetString(82369553), ResourceStrings.GetString(82379655))

            ' Anything that escapes the eleven per-supply guards is dropped by the empty handler
            ' at the end of this Try, and execution continues with alerts and events.
            Try
                ' The kit fields start empty because each supply handler logs kitName and
                ' kitColorDesc. A failure in the first entry before they are assigned therefore
                ' logs empty text, while later entries keep the previous entry's values until they
                ' overwrite them.
                kitName = String.Empty
                kitColor = String.Empty
                kitKitKey = String.Empty
                kitSerial = String.Empty
                kitColorDesc = String.Empty
                objResult = 0
                ' numSerie is the configured serial and TrsNumeroSerie the serial reported by the
                ' printer. Both are passed through to every detail line and SaveSupplyLevel call.
                numSerie = _deviceSerial
                TrsNumeroSerie = TrsSerial
                TrsCodProd = ResourceStrings.GetString(82364652)

                Try
                    ' The entry text is trimmed, a resource substring is replaced, commas become
                    ' spaces, and the result is split on ';'. The first segment becomes the kit
                    ' name and the second, if any, the kit key.
                    tempDatSubstrArr = objVersion.Pdu.VbList(19).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    ' A value with no ';' splits into one element, so index 1 throws and the key
                    ' falls back to empty instead of dropping the whole entry.
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    ' kitSerial and kitColorDesc take fixed values per entry rather than values
                    ' from the device. Here that is the toner field with the black colour field.
                    kitSerial = _dh.Toner
                    kitColorDesc = _dh.Color_Black

                    ' Position 21 divided by position 20, times 100. VB '/' divides as Double and
                    ' CInt rounds to nearest, half to even: 750/1000 gives 75, 1/8 gives 12.5 and
                    ' then 12. If position 20 is zero, CInt throws and the handler skips this
                    ' entry.
                    objResult = CInt(CInt(objVersion.Pdu.VbList(21).Value.ToString()) / CInt(objVersion.Pdu.VbList(20).Value.ToString()) * 100)
                    ' This row records TrsCount in the count column. Every later supply row
                    ' records kitQtUse there and in SaveSupplyLevel.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & TrsCount & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    ' The detail line is added before the database write. If SaveSupplyLevel throws,
                    ' the line stays in _detailLines with no matching row.
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, TrsCount, kitKitKey, objResult)

                Catch ex As Exception
                    ' The three traces record the kit being processed, the model and printer
                    ' serial, and the exception message. Nothing is rethrown, so the next entry
                    ' still runs.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Second toner entry: text at 22, ratio 24 over 23, with the second black
                    ' colour field. From here on, the count column carries kitQtUse.
                    tempDatSubstrArr = objVersion.Pdu.VbList(22).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Toner
                    kitColorDesc = _dh.Color_Black_K2

                    ' Same rounding and zero-denominator behaviour as the first entry; only the
                    ' positions differ.
                    objResult = CInt(CInt(objVersion.Pdu.VbList(24).Value.ToString()) / CInt(objVersion.Pdu.VbList(23).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Cyan toner entry: text at 25, ratio 27 over 26.
                    tempDatSubstrArr = objVersion.Pdu.VbList(25).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Toner
                    kitColorDesc = _dh.Color_Cyan

                    objResult = CInt(CInt(objVersion.Pdu.VbList(27).Value.ToString()) / CInt(objVersion.Pdu.VbList(26).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Magenta toner entry: text at 28, ratio 30 over 29.
                    tempDatSubstrArr = objVersion.Pdu.VbList(28).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Toner
                    kitColorDesc = _dh.Color_Magenta

                    objResult = CInt(CInt(objVersion.Pdu.VbList(30).Value.ToString()) / CInt(objVersion.Pdu.VbList(29).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Yellow toner entry: text at 31, ratio 33 over 32.
                    tempDatSubstrArr = objVersion.Pdu.VbList(31).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Toner
                    kitColorDesc = _dh.Color_Yellow

                    objResult = CInt(CInt(objVersion.Pdu.VbList(33).Value.ToString()) / CInt(objVersion.Pdu.VbList(32).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' First drum entry: text at 34, ratio 36 over 35. kitSerial switches to the
                    ' drum field while the colour runs black, cyan, magenta, yellow as for the
                    ' toners.
                    tempDatSubstrArr = objVersion.Pdu.VbList(34).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Drum_Photoconductor
                    kitColorDesc = _dh.Color_Black

                    objResult = CInt(CInt(objVersion.Pdu.VbList(36).Value.ToString()) / CInt(objVersion.Pdu.VbList(35).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Cyan drum entry: text at 37, ratio 39 over 38.
                    tempDatSubstrArr = objVersion.Pdu.VbList(37).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Drum_Photoconductor
                    kitColorDesc = _dh.Color_Cyan

                    objResult = CInt(CInt(objVersion.Pdu.VbList(39).Value.ToString()) / CInt(objVersion.Pdu.VbList(38).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Magenta drum entry: text at 40, ratio 42 over 41.
                    tempDatSubstrArr = objVersion.Pdu.VbList(40).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Drum_Photoconductor
                    kitColorDesc = _dh.Color_Magenta

                    objResult = CInt(CInt(objVersion.Pdu.VbList(42).Value.ToString()) / CInt(objVersion.Pdu.VbList(41).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Yellow drum entry: text at 43, ratio 45 over 44.
                    tempDatSubstrArr = objVersion.Pdu.VbList(43).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Drum_Photoconductor
                    kitColorDesc = _dh.Color_Yellow

                    objResult = CInt(CInt(objVersion.Pdu.VbList(45).Value.ToString()) / CInt(objVersion.Pdu.VbList(44).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Fuser entry: text at 46, ratio 48 over 47, with the colour set to the
                    ' not-applicable field.
                    tempDatSubstrArr = objVersion.Pdu.VbList(46).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    kitSerial = _dh.Fuser
                    kitColorDesc = _dh.Color_Na

                    objResult = CInt(CInt(objVersion.Pdu.VbList(48).Value.ToString()) / CInt(objVersion.Pdu.VbList(47).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

                Try
                    ' Last entry reads positions 52, 53 and 54, the final three OIDs in the
                    ' request list.
                    tempDatSubstrArr = objVersion.Pdu.VbList(52).Value.ToString().Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    kitName = tempDatSubstrArr(0)
                    kitColor = String.Empty
                    Try
                        kitKitKey = tempDatSubstrArr(1)
                    Catch
                        kitKitKey = String.Empty
                    End Try

                    ' This field is converted with CStr, unlike the other entries, before it is
                    ' stored in the String kitSerial.
                    kitSerial = CStr(_dh.Xerox_Charge_Corotron)
                    kitColorDesc = _dh.Color_Na

                    objResult = CInt(CInt(objVersion.Pdu.VbList(54).Value.ToString()) / CInt(objVersion.Pdu.VbList(53).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & numSerie & ResourceStrings.GetString(82438990) & TrsTIMESTAMP & ResourceStrings.GetString(82438990) & TrsNumeroSerie & ResourceStrings.GetString(82438990) & kitQtUse & ResourceStrings.GetString(82438990) & kitName & ResourceStrings.GetString(82438990) & kitKitKey & ResourceStrings.GetString(82438990) & kitColor & ResourceStrings.GetString(82438990) & kitSerial & ResourceStrings.GetString(82438990) & objResult & ResourceStrings.GetString(82438990) & kitColorDesc)
                    SaveSupplyLevel(_deviceName, numSerie, TrsTIMESTAMP, TrsModeloEquipHrString, TrsCodProd, TrsNumeroSerie, kitSerial, kitColorDesc, kitName, kitQtUse, kitKitKey, objResult)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82438937) & kitName & ResourceStrings.GetString(82414465) & kitColorDesc)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ResourceStrings.GetString(82439418) & TrsModeloEquipHrString & ResourceStrings.GetString(82414465) & TrsNumeroSerie)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & TrsModeloEquipHrString & ResourceStrings.GetString(82413855) & TrsNumeroSerie, ex.Message)
                End Try

            Catch ex As Exception
            End Try

            ' Both alert calls run after parsing because the events call needs the printer serial
            ' and TrsCount from this poll. They are outside the supply Try, so a failure here is
            ' not swallowed by it.
            Alertas = GetDeviceAlerts(address, community, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, strVersion, TrsSerial, _deviceName, _deviceSerial, TrsCount)

            ' A failure in either write is logged to _errorLog and does not stop the method; the
            ' earlier database writes for supplies are already done.
            Try
                ' The XML write and the inventory update share one Try. If WriteXMLData throws,
                ' SaveInventoryReport is skipped for this poll.
                WriteXMLData(address, community, strVersion, codProduto, TrsModeloEquipHrString, TrsSerial, TimeStampInicio)

                ' infoTempArr(0) is the first comma part of the second ';' segment of position 8,
                ' and the empty string fills a fixed argument slot.
                SaveInventoryReport(_deviceName, _deviceSerial, TimeStampInicio, codProduto, TrsModeloEquipHrString, TrsSerial, infoTempArr(0), manufacturer, String.Empty, model, printerName, address, TrsfirmwareVersion, strUsuarioProprioSistema, strIdentificadormodulocentralaplicacao)

            Catch ex As Exception
                ' The error entry is framed by the same separator resource before and after. Its
                ' inner lines are stamped with a fresh DateTime.Now in TimeStampInicio's format,
                ' and GravaLogError is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSnmp As SnmpException
            ' Only SnmpException reaches this handler. The logged block carries the polled address
            ' and the exception message, and the alerts, XML and inventory steps are skipped for
            ' this poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
