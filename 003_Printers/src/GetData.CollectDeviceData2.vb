' Reads one printer's values over SNMP and turns them into report lines, XML data, an inventory
' record and alert lists. The method first reads text values and page counters through
' QueryValueText and QueryValueInt, adds up indexed values until one fails to convert, and maps
' the toner-type reply to a level text. It then checks that the black and colour counters add up
' to the total, and recomputes them if they don't. The results go to _reportLines,
' LexmarkGetCounters_sheets and three PollSnmpDevice calls. _reportLines and _detailLines are
' cleared first, so each call starts from empty buffers, and an SnmpException that reaches the
' outer block is written to _errorLog and flushed by GravaLogError.
#Region " Monta XML Device "

Imports System.Xml
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Xml.Serialization
Imports System.Data.Common
Imports TorneRo.Resources.Library.Fields
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Monta XML's dos dados coletados
    ''' </summary>
    Private Sub CollectDeviceData2(ByVal Ip As String, ByVal Community As String, ByVal Versao As String)
        ' This is set before the Try, so DeviceHomolog is assigned even when every later SNMP read
        ' fails.
        DeviceHomolog = ResourceStrings.GetString(82437252)
        Try
            Dim strImpressorIP As String
            Dim strDate As String
            Dim intContImpTotal As Integer
            Dim strTonerLevel As String
            Dim strImpressorSerial As String
            Dim strSnoticeLevel As String
            Dim typeToner As String
            Dim intContImpColor As Integer
            Dim intCount As Integer
            Dim strHour As String
            Dim intTonPretoInit As Integer
            Dim intContImpBlack As Integer
            Dim intContImpressoesTotal As Integer

            Dim strCaption As String = ResourceStrings.GetString(82443000)
            Dim strAlertTonerLevel As String = ResourceStrings.GetString(82437233)
            ' Pega data e Hora atual
            strDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strHour = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Inicializa array TraceLog
            Me._reportLines.Clear()
            ' Inicializa array TraceCrystal
            Me._detailLines.Clear()

            ' Each value is its own query with the same Ip, Community and Versao. strImpressorIP
            ' is the value the device returns, not a copy of the Ip parameter.
            strImpressorSerial = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82433742))
            strImpressorIP = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82439309))
            Dim strImpressorNome As String = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82439279))
            Dim strImpressorMAC As String = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82439233))
            Dim strNumLeituraOriginal As String = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82442456))
            ' Both stay empty and are passed only to SaveInventoryReport.
            Dim strSnoticeState As String = String.Empty
            Dim str As String = String.Empty

            intContImpTotal = Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82444192))
            ' intTonPretoInit stays 0 and is only passed on to PollSnmpDevice.
            intTonPretoInit = 0
            ' Each of these counters is the sum of two separate integer queries.
            intContImpBlack = Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82379598)) + Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82444151))
            intContImpColor = Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82379559)) + Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82380120))

            'Contador de Impressoes
            intContImpressoesTotal = 0
            Dim strJobs As String
            ' The loop index is added to the key, and each reply is summed through CInt. The first
            ' reply that CInt rejects (an empty string, non-numeric text or an overflow) ends the
            ' loop, so later indexes are never read. For example, replies "10", "5" and then ""
            ' give a total of 15.
            For intCount = 1 To 150
                strJobs = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82440447) & CStr(intCount))
                Try
                    intContImpressoesTotal = intContImpressoesTotal + CInt(strJobs)
                Catch
                    Exit For
                End Try
            Next

            ' strTonerLevel stays empty when typeToner matches none of the five cases below.
            strTonerLevel = String.Empty

            typeToner = Me.QueryValueText(Ip, Community, Versao, ResourceStrings.GetString(82442432))
            Select Case typeToner
                Case ResourceStrings.GetString(82437027)
                    strTonerLevel = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strTonerLevel = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strTonerLevel = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strTonerLevel = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strTonerLevel = ResourceStrings.GetString(82436943)
            End Select

            ' This is a fixed resource value, not a device query.
            strSnoticeLevel = ResourceStrings.GetString(82439669)

            ' Example: total 1000, black 600 and colour 300 give 900, which is not 1000. Colour is
            ' then read again from a different first key plus the key used as the second part of
            ' black above. If that gives 350, black becomes 1000 − 350 = 650.
            If ((intContImpBlack + intContImpColor) <> intContImpTotal) Then

                ' If a query throws, the assignment is skipped and the earlier counters stay in
                ' place. Because this catches every Exception, an SnmpException here is only
                ' traced and never reaches the outer handler.
                Try

                    intContImpColor = Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82442601)) + Me.QueryValueInt(Ip, Community, Versao, ResourceStrings.GetString(82444151))

                    intContImpBlack = intContImpTotal - intContImpColor

                    _logger.TraceLog(ResourceStrings.GetString(82380081), ResourceStrings.GetString(82380057) & strImpressorIP)

                Catch eOID As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82380046), ResourceStrings.GetString(82380530) & eOID.Message)

                End Try

            Else

                ' When the counters already agree, they are left as read and only a trace entry is
                ' written.
                _logger.TraceLog(ResourceStrings.GetString(82380081), ResourceStrings.GetString(82380506) & strImpressorIP)

            End If

            'TRACE IMPRESSAO
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strImpressorIP & ResourceStrings.GetString(82436922) & CStr(intContImpTotal))

            ' Like the total line above it, these lines share one prefix of device name, serial,
            ' date and reported IP, joined by the same separator. Only the label and the counter
            ' change.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strImpressorIP & ResourceStrings.GetString(82437526) & CStr(intContImpColor))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strImpressorIP & ResourceStrings.GetString(82437538) & CStr(intContImpBlack))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strImpressorIP & ResourceStrings.GetString(82437485) & CStr(intContImpressoesTotal))

            ' Called after the four report lines are added, with the same prefix parts.
            LexmarkGetCounters_sheets(Ip, Versao, Community, _deviceName, _deviceSerial, strDate, strImpressorIP)

            ' The three polls differ only in their four resource keys, the supply kind from _dh
            ' and the colour. All of them share the total counter, the zero starting value, the
            ' notice level and the serials.
            Me.PollSnmpDevice(Ip, Community, Versao, strHour, intContImpTotal, intTonPretoInit, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), Me._dh.Image_Unit, Me._dh.Color_Na, strImpressorSerial, strSnoticeLevel, _deviceSerial, strImpressorIP)
            Me.PollSnmpDevice(Ip, Community, Versao, strHour, intContImpTotal, intTonPretoInit, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), Me._dh.Toner, Me._dh.Color_Black, strImpressorSerial, strSnoticeLevel, _deviceSerial, strImpressorIP)
            Me.PollSnmpDevice(Ip, Community, Versao, strHour, intContImpTotal, intTonPretoInit, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), Me._dh.Maintenance_Kit, Me._dh.Color_Na, strImpressorSerial, strSnoticeLevel, _deviceSerial, strImpressorIP)
            ' WriteXMLData and SaveInventoryReport share one Try, so if WriteXMLData throws,
            ' SaveInventoryReport is skipped. The error is logged between two matching border
            ' lines, and execution still goes on to the alert queries.
            Try
                Me.WriteXMLData(Ip, Community, Versao, strSnoticeLevel, strImpressorSerial, strImpressorIP, strDate)

                Me.SaveInventoryReport(_deviceName, _deviceSerial, strDate, strSnoticeLevel, strImpressorSerial, strImpressorIP, strImpressorNome, strNumLeituraOriginal, strTonerLevel, str, strSnoticeState, Ip, strImpressorMAC, strCaption, strAlertTonerLevel)
            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()

            End Try

            ' Alertas and Eventos are only assigned when nothing above lets an SnmpException
            ' escape. Otherwise they keep their earlier values.
            Alertas = GetDeviceAlerts(Ip, Community, Versao)

            ' _deviceEvents also gets the total counter and identity values, which GetDeviceAlerts
            ' above does not.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, Versao, strImpressorIP, _deviceName, _deviceSerial, intContImpTotal)

        Catch e As SnmpException

            ' Entries carry the same date format as strDate and record the queried Ip, not
            ' strImpressorIP, which may never have been read. Exceptions other than SnmpException
            ' are not caught here and reach the caller.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()

        End Try

    End Sub

End Class
#End Region
