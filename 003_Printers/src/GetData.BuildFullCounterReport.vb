' Polls one networked printer for identity text, page counters and supply levels, and turns the
' readings into delimited text rows plus persisted records. Each of the four methods follows the
' same path: it stamps the read with the current date and time, fetches values through
' QueryValueText and QueryValueInt, appends counter rows to _reportLines, and handles each supply
' by building a detail row and saving it through SaveSupplyLevel or RecordSupplyLevels. It then
' calls WriteXMLData followed by SaveInventoryReport. The methods share class state: _deviceName
' and _deviceSerial must already be set by the caller because they lead every row, and
' _reportLines is cleared at the start of every method. They differ in which keys they query and
' which counters they report, and ReadDeviceStatus4 also maps a status code, gathers alerts and
' events, and writes failures to the error log.
Option Strict Off

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports TorneRo.Resources.Library
Imports System.Net
Imports Microsoft.Win32
Imports System.Management
Imports Data.Library
Imports System.Text
Imports System.ServiceProcess


Partial Public Class GetData


    ''' <summary>
    ''' Reads five identity texts and ten integer readings, writes nine counter rows and five supply
    ''' rows, then records the inventory. The outer handler catches only SnmpSharpNet.SnmpException
    ''' and discards it without logging. Any other exception thrown before the inner Try blocks, for
    ''' example by an identity or counter query, is not caught here and reaches the caller.
    ''' </summary>
    Private Sub BuildFullCounterReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)
        Try
            Dim modelName, readDate, supplyName As String, supplyLevel As Integer, supplyColor As String, pageCount As Integer
            Dim supplyType, partNumber, brandName, deviceInfo, readTime, supplyNote As String
            ' categoryCode uses the same resource key in all four methods. This method and
            ' ReadDeviceStatus4 share one profile key, and BuildShortCounterReport and
            ' BuildAltCounterReport share a different one. Both codes are used only as the last
            ' two arguments of SaveInventoryReport.
            Dim categoryCode As String = ResourceStrings.GetString(82443000)
            Dim profileCode As String = ResourceStrings.GetString(82437233)

            ' readDate and readTime come from two separate Date.Now reads with different formats.
            ' readDate goes into every text row and into WriteXMLData and SaveInventoryReport,
            ' while readTime is passed only to SaveSupplyLevel.
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Only _reportLines is reset here. _detailLines keeps whatever entries it already
            ' holds, and this method appends five more to it.
            _reportLines.Clear()
            ' brandName is a fixed resource value, not a device reading, so every device polled by
            ' this method gets the same brand.
            brandName = ResourceStrings.GetString(82433409)

            ' deviceInfo is read from the device in the three Build methods, whereas
            ' ReadDeviceStatus4 sets it from a resource string instead.
            deviceInfo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066))
            modelName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357710))
            Dim descriptionText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357666))
            Dim locationText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))

            Dim contactText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82347193))

            ' pageCount feeds the first counter row, the pageCount field of every detail row, and
            ' every SaveSupplyLevel call. A failed read therefore affects all of those outputs at
            ' once.
            pageCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346648))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352558))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346689))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352634))
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352596))
            Dim counter5 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352349))
            ' counter6 adds two separate readings before reporting. For example, 1200 and 300 give
            ' a single row value of 1500. If either query throws, no row is written for any
            ' counter, because all rows are added after all queries.
            Dim counter6 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353080)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353134))
            Dim counter7 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82356658))
            Dim counter8 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352505))

            ' Every counter row has the same shape: name, serial, readDate and model joined by one
            ' shared separator resource, then a per-counter label resource, then the value with no
            ' separator in between. The rows are added in a different order than the counters were
            ' read (counter4 before counter3, counter8 before counter7), so each label resource is
            ' tied to a specific variable. Any reordering must keep those label/variable pairs
            ' together.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437538) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380239) & counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437499) & counter5)

            ' The five supplies are handled in a fixed order: black, cyan, magenta, yellow, then
            ' waste. The first exception stops the remaining supplies. Rows and saves already done
            ' stay in place, and the empty Catch lets execution continue to the inventory step.
            Try
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82351658))
                ' partNumber and supplyNote stay empty for all five supplies, so every detail row
                ' has two consecutive separators at those positions.
                partNumber = String.Empty
                supplyNote = String.Empty
                ' supplyType is set once here and reused by the next three supplies. Only the
                ' waste supply overwrites it further down.
                supplyType = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Black
                ' A detail row has eleven fields joined by ten copies of the same separator: name,
                ' serial, readDate, model, pageCount, supplyName, partNumber, supplyNote,
                ' supplyType, supplyLevel, supplyColor. Code that reads _detailLines depends on
                ' this field order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Each supply is saved right after its row is added. A later failure in the block
                ' therefore leaves earlier supplies both listed and saved.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                ' The cyan, magenta and yellow steps change only name, level and color, and keep
                ' the shared partNumber, supplyNote and supplyType values set for black.
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82351621))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82352092))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82352055))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Na
                ' The type is switched to Waste_Toner only after the four colour supplies, so they
                ' keep Toner. Any supply step added after this one would inherit Waste_Toner
                ' unless it resets supplyType.
                supplyType = _dh.Waste_Toner
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

            Catch
            End Try

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll
            ' and the exception is swallowed with no log entry.
            Try
                WriteXMLData(ipAddress, community, version, brandName, deviceInfo, modelName, readDate)
                ' The three String.Empty arguments fill the slots where ReadDeviceStatus4 passes
                ' its status text and two decoded values. This call runs only if WriteXMLData
                ' returns without throwing.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, brandName, deviceInfo, modelName, descriptionText, locationText, String.Empty, String.Empty, String.Empty, ipAddress, contactText, categoryCode, profileCode)
            Catch
            End Try

        Catch ex As SnmpSharpNet.SnmpException
        End Try
    End Sub
    ''' <summary>
    ''' Shorter variant reporting the page count plus three counters, followed by the same
    ''' five-supply pattern with its own name and level keys. Error handling matches
    ''' BuildFullCounterReport: SnmpException is discarded, supply and inventory failures are
    ''' swallowed by their own Try blocks, and other exceptions from the earlier queries reach the
    ''' caller.
    ''' </summary>
    Private Sub BuildShortCounterReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)
        Try
            Dim modelName, supplyName As String, supplyLevel As Integer, supplyColor, readDate As String, pageCount As Integer
            Dim supplyType, partNumber, brandName, deviceInfo, readTime, supplyNote As String
            Dim categoryCode As String = ResourceStrings.GetString(82443000)
            ' This profile key differs from the one in BuildFullCounterReport, so
            ' SaveInventoryReport records these devices under a different profile code.
            Dim profileCode As String = ResourceStrings.GetString(82439333)

            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' As in the other Build methods, _detailLines is not cleared and keeps accumulating
            ' across calls.
            _reportLines.Clear()
            brandName = ResourceStrings.GetString(82433409)

            deviceInfo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066))
            modelName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357710))
            Dim descriptionText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357666))
            Dim locationText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))

            Dim contactText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82347193))

            ' Only four readings go into counter rows here, so _reportLines ends with four entries
            ' after a successful run.
            pageCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346648))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352847))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352558))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82357546))

            ' The four rows reuse the label resources of the first, second, third and seventh rows
            ' of BuildFullCounterReport. They pair those labels with counter2, counter1 and
            ' counter3 in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & counter3)

            ' Same fixed supply sequence and failure rule as the full report: the first exception
            ' skips the remaining supplies, and the inventory step still runs.
            Try
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442932))
                partNumber = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442856))
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442309))
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442715))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437954))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82437894))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                ' The waste supply uses its own name and level keys and switches supplyType last,
                ' for the same reason as in the full report.
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442826))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443236))
                supplyColor = _dh.Color_Na
                supplyType = _dh.Waste_Toner
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

            Catch
            End Try

            ' Same inventory step as in the other Build methods. A WriteXMLData failure skips
            ' SaveInventoryReport, and the exception is discarded.
            Try
                WriteXMLData(ipAddress, community, version, brandName, deviceInfo, modelName, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, brandName, deviceInfo, modelName, descriptionText, locationText, String.Empty, String.Empty, String.Empty, ipAddress, contactText, categoryCode, profileCode)
            Catch
            End Try

        Catch ex As SnmpSharpNet.SnmpException
        End Try
    End Sub
    ''' <summary>
    ''' Same identity queries, counter keys, counter rows, supply names, waste keys and profile code
    ''' as BuildShortCounterReport. Only the level keys of the four colour supplies differ. The
    ''' fullScan argument is accepted but nothing in this method reads it.
    ''' </summary>
    Private Sub BuildAltCounterReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal fullScan As Boolean)
        Try
            Dim modelName, supplyName As String, supplyLevel As Integer, supplyColor, readDate As String, pageCount As Integer
            Dim supplyType, partNumber, brandName, deviceInfo, readTime, supplyNote As String
            Dim categoryCode As String = ResourceStrings.GetString(82443000)
            Dim profileCode As String = ResourceStrings.GetString(82439333)

            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Only _reportLines is reset. Detail rows from earlier polls remain in _detailLines.
            _reportLines.Clear()
            brandName = ResourceStrings.GetString(82433409)

            deviceInfo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066))
            modelName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357710))
            Dim descriptionText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357666))
            Dim locationText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))

            Dim contactText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82347193))

            pageCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346648))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352847))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352558))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82357546))

            ' The row order and labels match BuildShortCounterReport exactly, so both variants
            ' produce the same four-row layout.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & counter3)

            ' Each supply step reads its name and level with separate queries, so a failed level
            ' query stops the block after that supply's name was already read but before its row
            ' was added.
            Try
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442932))
                partNumber = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437954))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

                ' The waste supply uses the same name and level keys as in
                ' BuildShortCounterReport.
                supplyName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442826))
                supplyLevel = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443236))
                supplyColor = _dh.Color_Na
                supplyType = _dh.Waste_Toner
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, deviceInfo, brandName, modelName, supplyType, supplyColor, supplyName, pageCount, partNumber, supplyLevel)

            Catch
            End Try

            ' The inventory record uses empty status and decoded-value fields, like the other
            ' Build methods.
            Try
                WriteXMLData(ipAddress, community, version, brandName, deviceInfo, modelName, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, brandName, deviceInfo, modelName, descriptionText, locationText, String.Empty, String.Empty, String.Empty, ipAddress, contactText, categoryCode, profileCode)
            Catch
            End Try

        Catch ex As SnmpSharpNet.SnmpException
        End Try
    End Sub
    ''' <summary>
    ''' The most complete poll: it reads identity texts, two text values passed through HexToString,
    ''' eleven counter values and a status code, then saves five supplies through RecordSupplyLevels
    ''' and collects alerts and events. Unlike the Build methods, it logs stage progress through
    ''' _logger.TraceLog. Inventory failures go to _errorLog followed by GravaLogError, and
    ''' SnmpException messages are traced instead of discarded.
    ''' </summary>
    Private Sub ReadDeviceStatus4(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal fullScan As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82428445), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is set from a fixed resource before any device query, so it holds this
            ' value even when a later query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' This method clears both _reportLines and _detailLines, so a run starts from empty
            ' lists in both.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82428445), ResourceStrings.GetString(82379712))

            Dim modelName, readDate As String
            Dim brandName As String = ResourceStrings.GetString(82433409)
            ' deviceInfo here is a fixed resource string, the same key used as a TraceLog
            ' category, rather than a value read from the device. That value flows into
            ' RecordSupplyLevels, WriteXMLData and SaveInventoryReport.
            Dim deviceInfo As String = ResourceStrings.GetString(82428445)
            modelName = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357710))
            Dim pageCount, counter2 As Integer
            Dim statusText, readTime, statusCode As String

            ' contactText uses a different key than the Build methods use for their contact value.
            Dim contactText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim locationText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            ' Every occurrence of a resource substring is removed from the raw text before it
            ' reaches HexToString. The result goes into one of the slots that the Build methods
            ' leave empty in SaveInventoryReport.
            Dim decodedInfo1 As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo2 As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim descriptionText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82357666))


            ' The dates are taken after the identity queries, unlike the Build methods, which
            ' stamp them before any query.
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim categoryCode As String = ResourceStrings.GetString(82443000)
            Dim profileCode As String = ResourceStrings.GetString(82437233)

            ' Trace entries mark each stage boundary, so the last entry written shows how far a
            ' failed poll got.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379703))

            pageCount = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346648))
            Dim counter1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352634))
            counter2 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352596))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82346689))
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352558))
            Dim counter5 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352349))
            ' counter6 is again the sum of two readings, using a different pair of keys than
            ' BuildFullCounterReport. For example, 800 and 150 produce one row value of 950.
            Dim counter6 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82355381)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82355342))
            Dim counter7 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352505))
            Dim counter8 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82355291))
            Dim counter9 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82355253))
            Dim counter10 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82352467))
            _logger.TraceLog(ResourceStrings.GetString(82428445), ResourceStrings.GetString(82379679))
            ' statusText defaults to empty, so a status code that matches none of the cases below
            ' is recorded as an empty status.
            statusText = String.Empty
            statusCode = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))
            ' The code is compared as text against five resource values, and the first match picks
            ' its paired resource text. There is no Case Else, so an unmatched or empty code keeps
            ' the empty default.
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

            ' Eleven counter rows are written, in an order that differs from the read order. For
            ' example, counter2 comes before counter1, and counter6 comes last.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437538) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437499) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380239) & counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380222) & counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380196) & counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & counter10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & counter6)

            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379655))
            ' Five RecordSupplyLevels calls replace the inline supply steps of the Build methods.
            ' Each call gets a name key and two level keys. For the four colours, the two level
            ' keys are identical. For the waste call they differ. The calls are not wrapped in
            ' their own Try, so an SnmpException here skips alerts, events and inventory and
            ' reaches the outer trace handler.
            RecordSupplyLevels(ipAddress, community, version, readTime, pageCount, counter2, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, deviceInfo, brandName, _deviceSerial, modelName)
            RecordSupplyLevels(ipAddress, community, version, readTime, pageCount, counter2, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, deviceInfo, brandName, _deviceSerial, modelName)
            RecordSupplyLevels(ipAddress, community, version, readTime, pageCount, counter2, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, deviceInfo, brandName, _deviceSerial, modelName)
            RecordSupplyLevels(ipAddress, community, version, readTime, pageCount, counter2, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, deviceInfo, brandName, _deviceSerial, modelName)
            RecordSupplyLevels(ipAddress, community, version, readTime, pageCount, counter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, deviceInfo, brandName, _deviceSerial, modelName)

            ' Alerts come from this class's GetDeviceAlerts, and events come from _deviceEvents.
            ' The events call also receives model, name, serial and pageCount. Both run before the
            ' inventory step, so they are set even if WriteXMLData or SaveInventoryReport fails
            ' afterwards.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, modelName, _deviceName, _deviceSerial, pageCount)

            Try
                WriteXMLData(ipAddress, community, version, brandName, deviceInfo, modelName, readDate)
                ' Unlike the Build methods, this call passes the mapped statusText and both
                ' decoded values in the three middle slots.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, brandName, deviceInfo, modelName, descriptionText, locationText, statusText, decodedInfo1, decodedInfo2, ipAddress, contactText, categoryCode, profileCode)
            Catch ex As Exception
                ' An error entry is framed by the same marker line before and after, with two
                ' timestamped lines in between: a fixed message and the exception message. All
                ' four lines are added before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only on this failure path, after the entry has been added to
                ' _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException anywhere outside the inner Try is traced with its message. Other
            ' exception types are not caught by this handler and propagate to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub
End Class
