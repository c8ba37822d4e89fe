' Reads one printer's identity, state and page counters over SNMP and turns them into report
' lines, XML data and an inventory record. All three routines follow the same order. They take
' timestamps, clear the shared _reportLines list, query values through QueryValueText and
' QueryValueInt, and append one line per value. They then take supply readings, call WriteXMLData
' and SaveInventoryReport, and last refresh Alertas and Eventos. The first two routines sample
' four toners and a waste container with ReadSnmpSample and ReadSnmpSampleDirect; the third passes
' its totals to QueryPrinterCountersWithFallback. _deviceName, _deviceSerial, _reportLines and
' _errorLog are class state shared with the rest of GetData, and SNMP failures are written to
' _errorLog before GravaLogError is called.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Variables"



#End Region


#Region "SNMP Functions"
    ''' <summary>
    ''' Collects identity, state and counters for one device. The set of counters depends on whether
    ''' _deviceName equals one fixed resource value: a match reads four mono counters, otherwise the
    ''' general and colour counters are read. An SnmpException reaching this method skips every
    ''' remaining step, including the alert refresh, and is logged; other exception types raised
    ''' outside the inner Try go to the caller.
    ''' </summary>
    Private Sub ReadPrinterStatus2(ByVal DeviceAddress As String, ByVal strComunidade As String, ByVal strVersao As String)
        Try
            Dim strModelo, strDataHora As String
            Dim intTotal As Integer
            Dim strTag, strStatus, strData, strEstado As String
            Dim intCor1, intCor2, intCor3, intCor4, intParcial As Integer
            Dim strUnidade As String
            Dim intMono1, intMono2, intMono3, intMono4, intGeral1, intGeral2, intSomaCor1, intSomaCor2 As Integer

            Dim community As New OctetString(strComunidade)
            Dim param As New AgentParameters(community)
            Dim strExtra1 As String = ResourceStrings.GetString(82443000)
            Dim strExtra2 As String = ResourceStrings.GetString(82437233)

            ' Two separate clock reads with different format strings. strDataHora goes into every
            ' report line and the saved records, while strData is passed only to the supply
            ' samples.
            strDataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is class state, so clearing it here keeps lines from an earlier device
            ' out of this run; it must come before any Add below.
            _reportLines.Clear()
            strTag = ResourceStrings.GetString(82384457)

            ' Each query is its own round trip through QueryValueText. The model read here becomes
            ' part of every report line and is passed on to the samples and both alert lookups.
            strModelo = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387172))
            Dim strInfo1 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390491))
            Dim strInfo2 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82439233))
            Dim strInfo3 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82442456))
            strEstado = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82442432))

            ' Starting empty means a state reading that matches no Case, including an empty one,
            ' gives SaveInventoryReport an empty status.
            strStatus = String.Empty
            ' Maps the raw state text to a status text by exact string comparison; the first
            ' matching Case wins and there is no Case Else.
            Select Case strEstado
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            intTotal = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387072))
            intParcial = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390916))
            ' For example, a total of 1200 and a partial of 1000 give 200. A partial larger than
            ' the total gives a negative value, which is written as it is.
            Dim intDiferenca As Integer = intTotal - intParcial
            ' intFinal is written after the branch-specific lines, as the last report line in both
            ' branches.
            Dim intFinal As Integer = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387216))
            strUnidade = ResourceStrings.GetString(82390056)

            ' Every optional counter is zeroed so the branch not taken leaves defined values; only
            ' the taken branch's values are written below.
            intMono1 = 0
            intMono2 = 0
            intMono3 = 0
            intMono4 = 0
            intGeral1 = 0
            intGeral2 = 0
            intCor1 = 0
            intCor2 = 0
            intCor3 = 0
            intCor4 = 0
            intSomaCor1 = 0
            intSomaCor2 = 0

            ' The same comparison is repeated when the lines are written, so the counters read and
            ' the counters reported always match.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                intMono1 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82394996))
                intMono2 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82393397))
                intMono3 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82394956))
                intMono4 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82393437))
            Else
                ' Queries the same key as intTotal a second time, so this is a separate reading of
                ' that counter.
                intGeral1 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387072))
                intGeral2 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390956))
                intCor1 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390876))
                intCor2 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82386978))
                intCor3 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82393351))
                intCor4 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82393823))
                ' Weighted sums in which the first counter of each pair counts twice. For example,
                ' intCor3 = 100 and intCor4 = 50 give intSomaCor1 = 250, and intCor1 = 40 and
                ' intCor2 = 10 give intSomaCor2 = 90. Under VB's default checked Integer
                ' arithmetic, an overflow raises OverflowException, which the SnmpException
                ' handler does not catch.
                intSomaCor1 = intCor3 * 2 + intCor4
                intSomaCor2 = intCor1 * 2 + intCor2
            End If

            ' Every report line has the same shape: name, serial, timestamp and model joined by
            ' one separator string, then a label string, then the value. The & operator turns the
            ' integer value into text.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82436922) & intTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443894) & intParcial)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443870) & intDiferenca)

            ' The mono path adds four lines and the other path adds eight, so the report holds
            ' eight lines in total on the mono path and twelve otherwise.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82394916) & intMono1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82394885) & intMono2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82391266) & intMono3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82391236) & intMono4)
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388777) & intGeral1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388490) & intGeral2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388976) & intCor1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388944) & intCor2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388912) & intCor3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388887) & intCor4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388822) & intSomaCor1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388842) & intSomaCor2)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437485) & intFinal)

            ' Four toner samples, then one waste sample. Each gets its own three keys plus the _dh
            ' type and colour constants, and intTotal is passed in both counter positions. The
            ' waste reading goes through ReadSnmpSampleDirect instead of ReadSnmpSample.
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSampleDirect(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)

            ' Output has its own handler, so a failure while writing XML or saving the inventory
            ' record is logged but does not stop the alert refresh below. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this run.
            Try
                WriteXMLData(DeviceAddress, strComunidade, strVersao, strUnidade, strTag, strModelo, strDataHora)
                ' strInfo1 and strInfo3 go before the status, two empty strings follow it, and
                ' strInfo2 comes after the device address; the argument order has to match
                ' SaveInventoryReport's parameters.
                SaveInventoryReport(_deviceName, _deviceSerial, strDataHora, strUnidade, strTag, strModelo, strInfo1, strInfo3, strStatus, String.Empty, String.Empty, DeviceAddress, strInfo2, strExtra1, strExtra2)
            Catch ex As Exception
                ' The entry is framed by the same separator line at both ends, and each inner line
                ' gets a fresh timestamp. GravaLogError is called only after the whole entry has
                ' been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are refreshed only when the body reaches this point, so after an
            ' SNMP failure they keep whatever they held before. The device-event lookup also
            ' receives the model, name, serial and intTotal read above.
            Me.Alertas = Me.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao, strModelo, _deviceName, _deviceSerial, intTotal)

        Catch exSnmp As SnmpSharpNet.SnmpException
            ' The SNMP failure entry holds a separator, a timestamped message, the device address,
            ' the exception message and a closing separator, in that order.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as ReadPrinterStatus2, but with no branch on the device name: it always reads
    ''' the general and colour counters. It uses its own tag and two different keys for the third
    ''' and fourth colour counters. Where ReadPrinterStatus2 reports the partial and difference
    ''' counters, this routine reports plain sums.
    ''' </summary>
    Private Sub ReadPrinterSupplies2(ByVal DeviceAddress As String, ByVal strComunidade As String, ByVal strVersao As String)
        Try
            Dim strModelo, strDataHora As String
            Dim intTotal As Integer
            Dim strTag, strStatus, strData, strEstado, strUnidade As String
            Dim intCor1, intCor2, intCor3, intCor4 As Integer

            Dim community As New OctetString(strComunidade)
            Dim param As New AgentParameters(community)
            Dim strExtra1 As String = ResourceStrings.GetString(82443000)
            Dim strExtra2 As String = ResourceStrings.GetString(82437233)

            strDataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strData = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' The tag differs from the other two routines and travels with the samples, the XML
            ' output and the inventory record.
            strTag = ResourceStrings.GetString(82384408)

            strModelo = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387172))
            Dim strInfo1 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390491))
            Dim strInfo2 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82439233))
            Dim strInfo3 As String = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82442456))
            strEstado = QueryValueText(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82442432))

            strStatus = String.Empty
            Select Case strEstado
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            intTotal = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387072))
            Dim intFinal As Integer = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387216))
            strUnidade = ResourceStrings.GetString(82390056)
            ' Queries the same key as intTotal again, as a separate reading.
            Dim intGeral1 As Integer = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387072))
            Dim intGeral2 As Integer = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390956))
            intCor1 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82390876))
            intCor2 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82386978))
            intCor3 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387450))
            intCor4 = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387410))
            ' Plain sums: intCor1 = 300 and intCor2 = 150 give intSomaA = 450, and intCor3 = 80
            ' and intCor4 = 20 give intSomaB = 100. They are written under the labels that
            ' ReadPrinterStatus2 uses for its partial and difference lines.
            Dim intSomaA As Integer = intCor1 + intCor2
            Dim intSomaB As Integer = intCor3 + intCor4

            ' Ten lines in a fixed order: the total, the two sums, the two general readings, the
            ' four colour counters, then the final reading.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82436922) & intTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443894) & intSomaA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443870) & intSomaB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388777) & intGeral1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388490) & intGeral2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388976) & intCor1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388944) & intCor2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388912) & intCor3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82388887) & intCor4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437485) & intFinal)

            ' The supply samples use the same keys and constants as in ReadPrinterStatus2; only
            ' the tag differs.
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSample(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)
            ReadSnmpSampleDirect(DeviceAddress, strComunidade, strVersao, strData, intTotal, intTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, strTag, ResourceStrings.GetString(82390056), _deviceSerial, strModelo)

            ' Same output and logging pattern as above: a failure here is logged and the alert
            ' refresh still runs.
            Try
                WriteXMLData(DeviceAddress, strComunidade, strVersao, strUnidade, strTag, strModelo, strDataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, strDataHora, strUnidade, strTag, strModelo, strInfo1, strInfo3, strStatus, String.Empty, String.Empty, DeviceAddress, strInfo2, strExtra1, strExtra2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in the other routine, these assignments are skipped if an SNMP failure ended the
            ' body earlier.
            Me.Alertas = Me.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao, strModelo, _deviceName, _deviceSerial, intTotal)

        Catch exSnmp As SnmpSharpNet.SnmpException
            ' The same SNMP failure entry as in ReadPrinterStatus2, including the device address.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Builds its own request for the model instead of using QueryValueText, reads a different
    ''' set of counter keys, and hands the totals to QueryPrinterCountersWithFallback. It takes no
    ''' other supply readings.
    ''' </summary>
    Private Sub ReadPrinterCounters(ByVal DeviceAddress As String, ByVal strComunidade As String, ByVal strVersao As String)
        ' Only SnmpException is handled by this outer block; any other exception type that escapes
        ' the inner output handler goes to the caller.
        Try
            Dim strModelo, strDataHora As String
            Dim intTotal As Integer
            Dim param As AgentParameters
            Dim anonymousPacket As Object
            Dim request As Pdu
            Dim strTag As String
            Dim intContadorA As Integer
            Dim SNMPVersion As String
            Dim intParcial, intDiferenca, intContadorB As Integer
            Dim strUnidade As String

            Dim community As New OctetString(strComunidade)
            param = New AgentParameters(community)
            Dim strExtra1 As String = ResourceStrings.GetString(82443000)
            ' The second extra value uses a different key from the other two routines and is
            ' passed to SaveInventoryReport as its last argument.
            Dim strExtra2 As String = ResourceStrings.GetString(82439333)

            strDataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so letter case and
            ' surrounding spaces in the setting do not matter. Each Case sets the protocol version
            ' on param and creates a matching packet, but that packet is replaced by the reply at
            ' the Request call.
            SNMPVersion = strVersao.ToUpper.Trim
            Select Case SNMPVersion
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    anonymousPacket = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    anonymousPacket = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    anonymousPacket = New SnmpV3Packet
            End Select

            Dim ipadd As New SnmpSharpNet.IpAddress(DeviceAddress)
            ' Port 161 is the standard SNMP agent port. The target also takes a 2000 ms timeout
            ' and one retry.
            Dim target As New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)
            ' One Get request carries two keys, so a single round trip returns both values.
            request = New Pdu(PduType.Get)

            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))

            ' Close runs in Finally so the UDP target is released even when the request times out
            ' or throws; an SnmpException from Request then reaches the outer handler.
            Try
                anonymousPacket = target.Request(request, param)
            Finally
                target.Close()
            End Try
            strTag = ResourceStrings.GetString(82384384)

            ' A late-bound chain through CallByName: it reads a member of the reply, then an
            ' indexed member with 1 as the index, then a member of that item, and converts the
            ' result to text. The resource names and the index select which value of the two-key
            ' request becomes the model.
            strModelo = CallByName(CallByName(CallByName(anonymousPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' These counters use different keys from the other two routines, although they go
            ' through the same QueryValueInt helper.
            intTotal = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387596))
            intParcial = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82388094))
            ' Worked example: a total of 8000 and a partial of 7400 give 600. This difference
            ' is also passed to QueryPrinterCountersWithFallback.
            intDiferenca = intTotal - intParcial
            intContadorA = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82388052))
            intContadorB = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387831))
            ' For example, counter A = 500 and counter B = 120 give 380, which is written as its
            ' own report line.
            Dim intDiferencaContador As Integer = intContadorA - intContadorB
            Dim intRestante As Integer = intTotal - intContadorA
            Dim intFinal As Integer = QueryValueInt(DeviceAddress, strComunidade, strVersao, ResourceStrings.GetString(82387648))
            strUnidade = ResourceStrings.GetString(82390056)

            ' Seven lines in a fixed order: total, partial, difference, the two counters, their
            ' difference, then the final reading.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82436922) & intTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443894) & intParcial)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82443870) & intDiferenca)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82380239) & intContadorA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82380222) & intContadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82380196) & intDiferencaContador)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDataHora & ResourceStrings.GetString(82438990) & strModelo & ResourceStrings.GetString(82437485) & intFinal)

            ' Called after the report lines are built and before the XML and inventory output,
            ' with the tag, model, total and difference computed above.
            QueryPrinterCountersWithFallback(DeviceAddress, strComunidade, strVersao, strTag, strModelo, intTotal, intDiferenca)

            Try
                WriteXMLData(DeviceAddress, strComunidade, strVersao, strUnidade, strTag, strModelo, strDataHora)
                ' The info and status slots are empty strings here because this routine does not
                ' query them.
                SaveInventoryReport(_deviceName, _deviceSerial, strDataHora, strUnidade, strTag, strModelo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, DeviceAddress, String.Empty, strExtra1, strExtra2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Reached only when no SnmpException ended the body earlier; otherwise Alertas and
            ' Eventos keep their previous values.
            Me.Alertas = Me.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(DeviceAddress, strComunidade, strVersao, strModelo, _deviceName, _deviceSerial, intTotal)

        Catch exSnmp As SnmpSharpNet.SnmpException
            ' The same SNMP failure entry as the other routines: separator, message, device
            ' address, exception text and separator.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exSnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
