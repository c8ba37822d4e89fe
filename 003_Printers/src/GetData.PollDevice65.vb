' Polls one printer and records its identity, page counters, two black supply levels, alerts and
' an inventory entry. An SNMP Get fetches six values in one request, and each value is read by its
' position in the reply. HTTP requests to the device then supply extra counters. Further
' single-value SNMP queries supply the two supply levels. The results are appended to the class's
' report and detail line lists, passed to the save methods, and written to the error log when a
' step fails.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Net
Imports System.threading
Imports System.Management
Imports System.Security.Cryptography
Imports SnmpSharpNet
Imports TorneRo.Sistema.MySQL
Imports TorneRo.Generico
Imports System.Data.Odbc

Partial Public Class GetData

    Private Sub PollDevice65(ipAddress As String, community As String, version As String, verbose As Boolean)

        Try

            Dim deviceModel As String
            Dim readTime As String
            Dim response As Object
            Dim partNumber As String
            Dim request As Pdu
            Dim supplyName As String
            Dim levelPercent As Integer
            Dim pageCount As Integer
            Dim statusText As String
            Dim maxCapacity As Integer
            Dim currentLevel As Integer
            Dim statusCode As String
            ' Holds the community and SNMP version that the target request uses.
            Dim agentParams As AgentParameters
            Dim brandName As String
            Dim productName As String
            Dim supplyDescription As String
            Dim supplyQuantity As Integer
            Dim versionText As String
            Dim readDate As String
            Dim descriptionParts As String()

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These two values are not used until the final SaveInventoryReport call, where they
            ' are its last two arguments.
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)

            ' Two separate DateTime.Now calls format the same moment two ways; readTime goes into
            ' report lines and the XML and inventory calls, readDate only into SaveSupplyLevel.
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are emptied first, so after the call they hold only the lines from this
            ' device.
            _reportLines.Clear()
            _detailLines.Clear()

            versionText = version.ToUpper.Trim

            ' If the version text matches none of the cases, agentParams keeps whatever version it
            ' was built with.
            Select Case versionText

                Case ResourceStrings.GetString(82414588)

                    agentParams.Version = SnmpVersion.Ver1

                    response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agentParams.Version = SnmpVersion.Ver2

                    response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3

                    response = New SnmpV3Packet

            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(ipAddress)
            ' Port 161, a 2000 ms timeout and one retry, per the SnmpSharpNet UdpTarget
            ' constructor.
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)

            ' Each string is added as an object identifier with no value; the reply's VbList keeps
            ' this order, so indexes 0 to 5 below depend on the order of these six lines.
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            ' The Finally closes the target's socket even when Request throws, and the exception
            ' still reaches the outer SnmpException handler.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' The brand comes from a fixed resource string and is not read from the device.
            brandName = ResourceStrings.GetString(82402837)

            ' response is declared As Object, so this member access is late bound, which Option
            ' Strict Off permits. The first value splits on ";" into product name and firmware
            ' text. A value with no ";" makes index 1 throw, and that exception is not an
            ' SnmpException, so it leaves the method.
            descriptionParts = response.Pdu.VbList(0).Value.ToString().Split(";")
            productName = descriptionParts(0)
            Dim firmwareInfo As String = descriptionParts(1)
            Dim responseValue3 As String = response.Pdu.VbList(3).Value.ToString()
            Dim responseValue2 As String = response.Pdu.VbList(2).Value.ToString()
            deviceModel = response.Pdu.VbList(1).Value.ToString().Trim
            ' CInt throws if the counter text is not numeric; that also escapes the outer handler.
            pageCount = CInt(response.Pdu.VbList(5).Value.ToString())

            Dim hasSuffix As Boolean = deviceModel.EndsWith(ResourceStrings.GetString(82402764))

            If hasSuffix Then
                ' Replace removes every occurrence of the suffix text, not only the trailing one.
                deviceModel = deviceModel.Replace(ResourceStrings.GetString(82402764), String.Empty)
            End If

            statusText = String.Empty
            ' A status code that matches none of the five cases leaves statusText empty in the
            ' inventory report.
            statusCode = response.Pdu.VbList(4).Value.ToString()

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

            ' Report lines join name, serial, time and model with the same separator; the closing
            ' resource text plus a number marks which counter the line carries, here the SNMP page
            ' count.
            _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(pageCount)))

            Try

                ' All six requests run before any value is parsed, so one failed request jumps to
                ' the outer Catch and no HTTP counter line is added. Each reply is split on
                ' carriage returns, and element 1, the second line, is used.
                Dim counterLines1 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(vbCr)
                Dim counterLines2 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString().Split(vbCr)
                Dim counterLines3 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString().Split(vbCr)
                Dim counterLines4 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(vbCr)
                Dim counterLines5 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951)).ToString().Split(vbCr)
                Dim counterLines6 As String() = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405899)).ToString().Split(vbCr)

                Try

                    ' Trim drops the line feed left at the start of the element when the reply
                    ' uses CR LF, and spaces. Each counter has its own Try, so a missing or
                    ' non-numeric second line skips only that report line.
                    Dim counter1 As Integer = CInt(counterLines1(1).Trim)
                    _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & CStr(counter1)))

                Catch

                End Try

                Try

                    Dim counter2 As Integer = CInt(counterLines2(1).Trim)
                    _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & CStr(counter2)))

                Catch

                End Try

                Try

                    Dim counter3 As Integer = CInt(counterLines3(1).Trim)

                    _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437499) & CStr(counter3)))

                Catch

                End Try

                Try

                    Dim counter4 As Integer = CInt(counterLines4(1).Trim)

                    _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82406371) & CStr(counter4)))

                Catch

                End Try

                Try

                    ' The last two replies are added into one counter; for example 120 and 30 give
                    ' a line with 150. If either fails to parse, the line is skipped.
                    Dim counterSum As Integer = CInt(counterLines5(1).Trim) + CInt(counterLines6(1).Trim)

                    _reportLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(counterSum)))

                Catch

                End Try

            Catch ex As Exception

                ' Error entries are framed by the same separator line above and below, each inner
                ' line starts with a timestamp in readTime's format, and GravaLogError is called
                ' after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406319))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' The values are reset before each supply block so that values from the previous block
            ' cannot carry over into this one.
            supplyName = String.Empty
            partNumber = String.Empty
            levelPercent = 0
            maxCapacity = 0
            currentLevel = 0
            supplyDescription = String.Empty
            supplyQuantity = 1

            Try

                supplyName = ResourceStrings.GetString(82407629)

                ' The part number is the text after the first ":"; with no ":" the index throws,
                ' and the inner Catch leaves it empty without skipping the supply.
                Dim supplyParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369)).Split(":")

                Try
                    partNumber = supplyParts(1)
                Catch ex As Exception
                    partNumber = String.Empty
                End Try

                maxCapacity = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442339))
                currentLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442309))
                ' The / operator gives a Double, and CInt then rounds half to even; for example
                ' 3000 of 12000 gives 25, and 1 of 8 gives 12.5, which becomes 12. A capacity of 0
                ' yields Infinity or NaN, CInt throws OverflowException, and the outer Catch logs
                ' it, so no detail line or save follows.
                levelPercent = CInt(((currentLevel / maxCapacity) * 100))

                ' The detail line extends the report fields with pages, supply name, part number,
                ' description, supply kind, percent and colour. It is added before the save, so a
                ' failing save still leaves it in the list.
                _detailLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & _dh.Color_Black))

                ' supplyQuantity stays 1 and supplyDescription stays empty from the reset above.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, productName, brandName, deviceModel, _dh.Toner, _dh.Color_Black, supplyName, pageCount, supplyQuantity, partNumber, levelPercent)

            Catch ex As Exception
                ' Supply failures go to _logger and not to _errorLog, so GravaLogError is not
                ' called for them.
                _logger.SPL_Error(deviceModel, ResourceStrings.GetString(82407615) & ex.Message)
            End Try

            supplyName = String.Empty
            partNumber = String.Empty
            levelPercent = 0
            maxCapacity = 0
            currentLevel = 0
            supplyDescription = String.Empty
            supplyQuantity = 1

            Try

                supplyName = ResourceStrings.GetString(82407574)

                ' This block repeats the one above with different identifiers, and records the
                ' drum kind instead of toner.
                Dim supplyParts As String() = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279)).Split(":")

                Try
                    partNumber = supplyParts(1)
                Catch ex As Exception
                    partNumber = String.Empty
                End Try

                maxCapacity = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442745))
                currentLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442715))
                levelPercent = CInt(((currentLevel / maxCapacity) * 100))

                _detailLines.Add(CStr(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & _dh.Drum_Photoconductor & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & _dh.Color_Black))

                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, productName, brandName, deviceModel, _dh.Drum_Photoconductor, _dh.Color_Black, supplyName, pageCount, supplyQuantity, partNumber, levelPercent)

            Catch ex As Exception
                _logger.SPL_Error(deviceModel, ResourceStrings.GetString(82407615) & ex.Message)
            End Try

            ' These two calls are outside any inner Try, so an exception other than SnmpException
            ' from them leaves the method before the XML and inventory steps.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, deviceModel, _deviceName, _deviceSerial, pageCount)

            Try

                ' The inventory report is saved only if WriteXMLData returns normally. Both empty
                ' strings fill two report fields that nothing here supplies.
                WriteXMLData(ipAddress, community, version, brandName, productName, deviceModel, readTime)

                SaveInventoryReport(_deviceName, _deviceSerial, readTime, brandName, productName, deviceModel, firmwareInfo, responseValue3, statusText, String.Empty, String.Empty, ipAddress, responseValue2, extraValue1, extraValue2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Only SnmpException is handled here, for example a timeout from the request. The
            ' handler uses the same log texts as the HTTP counter failure, so both cases produce
            ' the same error entries.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82406319))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
