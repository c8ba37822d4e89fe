' Polls one printer through QueryValueText and QueryValueInt and turns the answers into
' page-counter rows, per-supply rows and an inventory record. The method first empties the shared
' _reportLines and _detailLines lists, so after a call they hold only this device's rows. Each row
' starts with the _deviceName and _deviceSerial fields, which this method reads but never sets.
' Counters go to _reportLines; each color cartridge and the waste container go to _detailLines and
' SaveSupplyLevel; alerts and events land in Alertas and Eventos; WriteXMLData and
' SaveInventoryReport run last. SNMP failures outside the per-supply blocks end the collection and
' are logged through _errorLog and GravaLogError.
Imports System.Management

Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Text

Partial Public Class GetData

#Region " Atributos "

#End Region

    ''' <summary>
    ''' Every query passes ip, community and deviceType through unchanged, so they must address the
    ''' same device for the whole call. The outer handler catches only SnmpSharpNet.SnmpException,
    ''' so other exception types raised outside the inner Try blocks leave the method.
    ''' </summary>
    Private Sub CollectPrinterData(ByVal ip As String, ByVal community As String, ByVal deviceType As String, ByVal enabled As Boolean)
        'função que monta string com informações da impressora para a realizaçao do INSERT
        Try

            Dim serialNumber As String
            Dim timestamp As String
            Dim totalPages As Int32
            Dim countedPages As Int32
            Dim representative As String
            Dim printerName As String
            Dim statusText As String
            Dim dateKey As String
            Dim otherCounter As Int32
            Dim statusCode As String
            ' Each supply is described by a name, a part, a type, a level and a color. The part
            ' variables are always set to an empty string below.
            Dim cyanName, cyanPart, cyanType As String
            Dim cyanLevel As Int32
            Dim cyanColor, magentaName, magentaPart, magentaType As String
            Dim magentaLevel As Int32
            Dim magentaColor, yellowName, yellowPart, yellowType As String
            Dim yellowLevel As Int32
            Dim yellowColor, blackName, blackPart, blackType As String
            Dim blackLevel As Int32
            Dim blackColor, wasteName, wastePart, wasteType As String
            Dim wasteLevel As Int32
            Dim wasteColor As String

            ' The connection string and report source are used only by SaveInventoryReport.
            Dim _connectionString As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82437233)

            ' timestamp goes into every text row, the XML and the inventory record. dateKey uses a
            ' different format and goes only to SaveSupplyLevel.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateKey = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are fields shared with the rest of the class. Clearing them here keeps
            ' rows from an earlier device out of this device's output.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            'representante usado para identificars as consultas
            representative = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82386066))

            'nome da impressora
            printerName = ResourceStrings.GetString(82326873)

            ' deviceInfo and deviceDetail are only passed on to SaveInventoryReport.
            Dim deviceInfo As String = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82333059))

            Dim deviceDetail As String = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442456))

            ' There is no Case Else, so a status code that matches none of the five cases leaves
            ' statusText empty.
            statusText = String.Empty

            statusCode = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442432))

            ' The status is matched as an exact string against five resource values, and the first
            ' match wins.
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

            'número de série
            serialNumber = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82390088))

            ' deviceProperty is only used by SaveInventoryReport.
            Dim deviceProperty As String = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82329601))

            ' Every occurrence of a resource-defined substring is removed from the raw answer
            ' before HexToString decodes it. decodedText2 below is built the same way from a
            ' different query.
            Dim decodedText1 As String = HexToString(QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82436163)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim decodedText2 As String = HexToString(QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82439233)).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            'número páginas impressas
            totalPages = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82327039))
            ' countedPages is the sum of four separate counters. For example, 300 + 200 + 100 + 50
            ' = 650.
            countedPages = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82327372))
            countedPages = countedPages + QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82327332))
            countedPages = countedPages + QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82331366))
            countedPages = countedPages + QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82331326))
            ' The remainder is the total minus the four summed counters. For example, a total of
            ' 1000 with 650 counted gives 350. It goes negative if the counters exceed the total.
            Dim remainingPages As Int32 = totalPages - countedPages
            Dim extraCounter1 As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82326957))
            Dim extraCounter2 As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82326999))
            ' otherCounter adds three more counters, in the same way as countedPages.
            otherCounter = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82331286))
            otherCounter = otherCounter + QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82333306))
            otherCounter = otherCounter + QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82326915))

            ' The six rows share one prefix joined by the same separator string and differ only in
            ' the label resource and the value. They are written in this order: total, remaining,
            ' counted, extraCounter2, extraCounter1, otherCounter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & CStr(remainingPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & CStr(countedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & CStr(extraCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & CStr(extraCounter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & CStr(otherCounter))

            'VARIAVEIS DE CADA IMPRESSORA
            Try
                ' Each supply block has its own Try with an empty Catch, so any failure skips only
                ' that supply and the next block still runs. A failure before _detailLines.Add
                ' means no row and no save. A failure inside SaveSupplyLevel leaves the row
                ' already added.
                cyanName = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442369))
                cyanPart = String.Empty
                Dim cyanExtra As String = String.Empty

                ' The type and color values come from _dh and are written unchanged into the row
                ' and into SaveSupplyLevel.
                cyanType = _dh.Toner

                Dim cyanCurrent As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442309))
                Dim cyanMax As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442339))

                ' The integer division yields a Double, and CInt rounds half to even. For example,
                ' 5 / 8 * 100 = 62.5 becomes 62, and 750 / 1500 * 100 gives 50. A zero maximum
                ' produces Infinity or NaN, CInt then throws OverflowException, and the empty
                ' Catch skips this cartridge.
                cyanLevel = CInt(cyanCurrent / cyanMax * 100)

                cyanColor = _dh.Color_Cyan

                ' Detail row field order: device name, device serial, timestamp, serial number,
                ' total pages, supply name, part, extra, type, level, color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & cyanName & ResourceStrings.GetString(82438990) & cyanPart & ResourceStrings.GetString(82438990) & cyanExtra & ResourceStrings.GetString(82438990) & cyanType & ResourceStrings.GetString(82438990) & CStr(cyanLevel) & ResourceStrings.GetString(82438990) & cyanColor)
                ' SaveSupplyLevel takes dateKey, not timestamp, plus representative and
                ' printerName, which never appear in the text row.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, representative, printerName, serialNumber, cyanType, cyanColor, cyanName, totalPages, cyanPart, cyanLevel)
            Catch ex As Exception
            End Try

            Try
                ' Magenta follows the cyan pattern with its own query keys and color value.
                magentaName = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442279))
                magentaPart = String.Empty
                Dim magentaExtra As String = String.Empty

                magentaType = _dh.Toner

                Dim magentaCurrent As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442715))

                Dim magentaMax As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442745))

                ' The percentage follows the same rule as cyan, including the rounding and the
                ' zero-maximum case.
                magentaLevel = CInt(magentaCurrent / magentaMax * 100)
                magentaColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & magentaName & ResourceStrings.GetString(82438990) & magentaPart & ResourceStrings.GetString(82438990) & magentaExtra & ResourceStrings.GetString(82438990) & magentaType & ResourceStrings.GetString(82438990) & CStr(magentaLevel) & ResourceStrings.GetString(82438990) & magentaColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, representative, printerName, serialNumber, magentaType, magentaColor, magentaName, totalPages, magentaPart, magentaLevel)
            Catch ex As Exception
            End Try

            Try
                ' Yellow repeats the cyan pattern with its own query keys.
                yellowName = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82437954))
                yellowPart = String.Empty
                Dim yellowExtra As String = String.Empty

                yellowType = _dh.Toner

                Dim yellowCurrent As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82437894))

                Dim yellowMax As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82437924))

                ' Same percentage rule as cyan.
                yellowLevel = CInt(yellowCurrent / yellowMax * 100)

                yellowColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & yellowName & ResourceStrings.GetString(82438990) & yellowPart & ResourceStrings.GetString(82438990) & yellowExtra & ResourceStrings.GetString(82438990) & yellowType & ResourceStrings.GetString(82438990) & CStr(yellowLevel) & ResourceStrings.GetString(82438990) & yellowColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, representative, printerName, serialNumber, yellowType, yellowColor, yellowName, totalPages, yellowPart, yellowLevel)
            Catch ex As Exception
            End Try

            Try
                ' Black repeats the cyan pattern with its own query keys.
                blackName = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442932))
                blackPart = String.Empty
                Dim blackExtra As String = String.Empty

                blackType = _dh.Toner

                Dim blackCurrent As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442856))

                Dim blackMax As Int32 = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82442902))

                ' Same percentage rule as cyan.
                blackLevel = CInt(blackCurrent / blackMax * 100)

                blackColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & blackName & ResourceStrings.GetString(82438990) & blackPart & ResourceStrings.GetString(82438990) & blackExtra & ResourceStrings.GetString(82438990) & blackType & ResourceStrings.GetString(82438990) & CStr(blackLevel) & ResourceStrings.GetString(82438990) & blackColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, representative, printerName, serialNumber, blackType, blackColor, blackName, totalPages, blackPart, blackLevel)
            Catch ex As Exception
            End Try

            Try
                wasteName = QueryValueText(ip, community, deviceType, ResourceStrings.GetString(82442826))
                wastePart = String.Empty
                Dim wasteExtra As String = String.Empty

                ' The waste container uses a different type value from the color cartridges.
                wasteType = _dh.Waste_Toner

                ' The waste level is taken as the raw queried integer, with no current/maximum
                ' ratio. It is therefore not scaled to a percentage here and cannot hit the
                ' zero-divisor case.
                wasteLevel = QueryValueInt(ip, community, deviceType, ResourceStrings.GetString(82443236))
                wasteColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & wasteName & ResourceStrings.GetString(82438990) & wastePart & ResourceStrings.GetString(82438990) & wasteExtra & ResourceStrings.GetString(82438990) & wasteType & ResourceStrings.GetString(82438990) & CStr(wasteLevel) & ResourceStrings.GetString(82438990) & wasteColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, representative, printerName, serialNumber, wasteType, wasteColor, wasteName, totalPages, wastePart, wasteLevel)
            Catch ex As Exception
            End Try

            'relatório de alertas - coleta via snmp
            Alertas = GetDeviceAlerts(ip, community, deviceType)

            ' Unlike the class's own GetDeviceAlerts above, this call also receives the serial
            ' number, device identity and total page count.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, deviceType, serialNumber, _deviceName, _deviceSerial, totalPages)

            ' The XML is written before the database. If WriteXMLData throws, SaveInventoryReport is
            ' skipped and only the error block is logged.
            Try
                ' WriteXMLData receives the same timestamp as the text rows, so every output from
                ' this call carries one time value.
                WriteXMLData(ip, community, deviceType, printerName, representative, serialNumber, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, printerName, representative, serialNumber, deviceProperty, deviceDetail, statusText, decodedText1, decodedText2, ip, deviceInfo, _connectionString, reportSource)
            Catch err As Exception
                ' The error block is framed by the same resource line before and after. Its middle
                ' lines carry a fresh timestamp and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & err.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called right after the entries are appended, so each failure is
                ' written out on its own.
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler runs only for SNMP failures outside the supply blocks, such as in the
            ' status or counter queries. It logs the IP and message, and skips everything after
            ' the failing query. Rows already added to _reportLines stay in the list.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


End Class
