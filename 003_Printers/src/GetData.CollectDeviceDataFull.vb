' Collects identity, status, page counters and supply data from one networked printing device, in
' three variants, and records them into the class's shared report, error and alert state. Each
' method reads values through QueryValueText and QueryValueInt using the given address, community
' and version. It appends counter lines to _reportLines, passes the gathered identity to
' WriteXMLData and SaveInventoryReport, and sets Alertas and Eventos. CollectDeviceDataFull and
' CollectDeviceDataPartial differ in the model substitution and in how many supply groups they
' pass to QueryTonerLevels. CollectHomologData clears _reportLines first, records only the total
' counter and reads supplies through QueryPrinterSupplies. An SnmpSharpNet.SnmpException from any
' query abandons the rest of the method and is written to _errorLog before GravaLogError is
' called.
#Region "Imports"
Imports System.Management
Imports System.Net.Sockets
Imports System.Text
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.ServiceProcess
#End Region

Partial Public Class GetData

#Region "Montadoras"

    ''' <summary>
    ''' Gathers identity text, a mapped status, seven counters and eight supply groups for one
    ''' device, then saves and refreshes alerts; the detailed argument is not read in this body.
    ''' </summary>
    Private Sub CollectDeviceDataFull(ByVal address As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try
            Dim totalCount As Integer
            Dim model As String
            Dim manufacturer As String
            Dim serialNumber As String
            Dim deviceId As String
            Dim uptime As String
            Dim location As String
            Dim contact As String
            Dim description As String
            Dim colorCount As Integer

            ' The two reserved values are never changed here and are passed straight to
            ' SaveInventoryReport.
            Dim reserved1 As String = ResourceStrings.GetString(82439336)

            Dim reserved2 As String = ResourceStrings.GetString(82439333)
            Dim statusText As String

            Dim timestamp As String
            Dim dateKey As String

            ' Two separate formats of the current time are taken: timestamp goes into every report
            ' line, the XML and inventory calls, while dateKey is passed only to QueryTonerLevels.
            timestamp = Format(DateAndTime.Now, ResourceStrings.GetString(82439080))
            dateKey = Format(DateAndTime.Now, ResourceStrings.GetString(82413824))

            model = QueryValueText(address, community, version, ResourceStrings.GetString(82386066))

            ' The manufacturer is a fixed resource string rather than a queried value, so every
            ' record written by this method carries the same manufacturer text whatever the device
            ' reports.
            manufacturer = ResourceStrings.GetString(82408263)
            deviceId = QueryValueText(address, community, version, ResourceStrings.GetString(82408655))
            uptime = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))
            serialNumber = QueryValueText(address, community, version, ResourceStrings.GetString(82390088))
            location = QueryValueText(address, community, version, ResourceStrings.GetString(82436187))
            contact = QueryValueText(address, community, version, ResourceStrings.GetString(82436163))

            description = QueryValueText(address, community, version, ResourceStrings.GetString(82349264))

            ' Starting from empty means a status code matching none of the five cases below
            ' reaches SaveInventoryReport as an empty string rather than the raw code.
            statusText = String.Empty
            Dim copyCount As Integer
            Dim printCount As Integer
            Dim scanCount As Integer

            Dim monoCount As Integer
            Dim faxCount As Integer
            ' Only this variant replaces one exact model string with another; the comparison is an
            ' exact String.Equals, so a value differing only in case or spacing is kept as read.
            Dim modelMatches As Boolean = (model.Equals(ResourceStrings.GetString(82429306)))
            If modelMatches Then
            model = ResourceStrings.GetString(82349680)
            End If
            Dim statusCode As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            ' The queried status code is compared against five resource strings and the first
            ' exact match picks the status text sent to SaveInventoryReport.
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

            ' The zero is overwritten a few lines down, so it only matters as the starting value;
            ' if any query before that throws, control leaves the method through the outer catch.
            totalCount = 0

            copyCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82408471))
            printCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82409131))
            scanCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82409325))

            ' The colour count is the sum of two separate counter reads, for example 300 and 100
            ' give a colorCount of 400.
            colorCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82408933)) + QueryValueInt(address, community, version, ResourceStrings.GetString(82409375))
            totalCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82408234))

            ' Monochrome is derived, not queried: with totalCount 1000 and colorCount 400 the line
            ' below reports 600; if the colour counters exceed the total, the result is negative
            ' and is written as such.
            monoCount = totalCount - colorCount
            faxCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82348271))

            ' Each of the seven lines shares the prefix _deviceName, _deviceSerial, timestamp and
            ' serialNumber joined by the same separator string, followed by a per-counter label
            ' string and the integer value, which & converts to text.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & printCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82379870) & (monoCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & faxCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & scanCount)

            'Total
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, serialNumber)
            ' Every supply call receives totalCount for both counter arguments; the calls differ
            ' only in their three lookup keys and the two _dh values passed, so adding a supply
            ' group means adding another call with its own keys.
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Waste_Toner, _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Transfer_Belt_Unit), _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Transfer_Roller, _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)

            ' Saving is isolated in its own Try so a failure here is logged and the method still
            ' goes on to refresh alerts; if WriteXMLData throws, SaveInventoryReport is skipped
            ' for this device.
            Try
                WriteXMLData(address, community, version, manufacturer, model, serialNumber, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, model, serialNumber, description, uptime, statusText, contact, location, address, deviceId, reserved1, reserved2)
            Catch ex As Exception
                ' Each error entry is framed by the same resource line before and after, with a
                ' freshly formatted time on the message and exception lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are replaced on every call, after saving; an SnmpException
            ' raised here is caught by the outer handler even though the inventory was already
            ' written.
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, serialNumber, _deviceName, _deviceSerial, totalCount)
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as CollectDeviceDataFull with the same keys, report lines, save and alert steps,
    ''' but without the model substitution and with only two supply calls; the detailed argument is
    ''' not read.
    ''' </summary>
    Private Sub CollectDeviceDataPartial(ByVal address As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try
            Dim deviceId As String
            Dim statusText As String
            Dim totalCount As Integer

            Dim serialNumber As String
            Dim model As String
            Dim manufacturer As String
            Dim uptime As String
            Dim location As String
            Dim contact As String
            Dim description As String

            ' As in the full variant, these two values are passed unchanged to
            ' SaveInventoryReport.
            Dim reserved1 As String = ResourceStrings.GetString(82439336)
            Dim reserved2 As String = ResourceStrings.GetString(82439333)
            Dim timestamp As String
            Dim dateKey As String

            timestamp = Format(DateAndTime.Now, ResourceStrings.GetString(82439080))
            dateKey = Format(DateAndTime.Now, ResourceStrings.GetString(82413824))

            model = QueryValueText(address, community, version, ResourceStrings.GetString(82386066))

            manufacturer = ResourceStrings.GetString(82408263)
            deviceId = QueryValueText(address, community, version, ResourceStrings.GetString(82408655))
            uptime = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))
            serialNumber = QueryValueText(address, community, version, ResourceStrings.GetString(82390088))
            location = QueryValueText(address, community, version, ResourceStrings.GetString(82436187))
            contact = QueryValueText(address, community, version, ResourceStrings.GetString(82436163))

            description = QueryValueText(address, community, version, ResourceStrings.GetString(82349264))

            statusText = String.Empty
            Dim statusCode As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            ' An unmatched status code leaves statusText empty, exactly as in the full variant.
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

            totalCount = 0
            Dim copyCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82408471))
            Dim printCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82409131))
            Dim scanCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82409325))

            ' For example counters of 250 and 50 give colorCount 300, and a total of 900 then
            ' yields a monochrome figure of 600 below.
            Dim colorCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82408933)) + QueryValueInt(address, community, version, ResourceStrings.GetString(82409375))
            totalCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82408234))

            Dim monoCount As Integer = totalCount - colorCount
            Dim faxCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82348271))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & printCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & colorCount)
            ' The explicit CStr gives the same text as the implicit conversion used for the other
            ' counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82379870) & CStr(monoCount))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & faxCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & scanCount)
            'Total
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, model, manufacturer, _deviceSerial, serialNumber)
            ' Only this second supply group follows the total group here, so a device handled by
            ' this variant gets two QueryTonerLevels calls instead of eight.
            QueryTonerLevels(address, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Waste_Toner, _dh.Color_Na, model, manufacturer, _deviceSerial, serialNumber)

            ' A failure in either save step is logged without stopping the alert refresh that
            ' follows.
            Try
                WriteXMLData(address, community, version, manufacturer, model, serialNumber, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, model, serialNumber, description, uptime, statusText, contact, location, address, deviceId, reserved1, reserved2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alert state is overwritten after saving, so a failure here leaves the saved
            ' inventory in place but is reported through the outer SnmpException handler.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, serialNumber, _deviceName, _deviceSerial, totalCount)
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Records status, one total counter and identity text, reads supplies through
    ''' QueryPrinterSupplies, refreshes alerts, and only then saves; the detailed argument is not
    ''' read.
    ''' </summary>
    Private Sub CollectHomologData(ByVal address As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try
            ' DeviceHomolog is set before any query, so it stays set even when the first query
            ' throws.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim statusText As String
            Dim serialNumber As String
            Dim timestamp As String
            Dim totalCount As Integer

            Dim manufacturer As String
            Dim model As String

            Dim reserved1 As String = ResourceStrings.GetString(82439336)
            ' The second reserved value comes from a different key than in the other two variants,
            ' so inventory records from this method carry a different value in that position.
            Dim reserved2 As String = ResourceStrings.GetString(82437233)

            timestamp = Format(DateAndTime.Now, ResourceStrings.GetString(82439080))

            ' Clearing drops lines left by earlier calls, so after this method _reportLines holds
            ' only this device's single total line, whereas the other two variants append to
            ' whatever is already there.
            _reportLines.Clear()

            ' The queried text is reused as statusText, so a code matching none of the five cases
            ' is saved as the raw value instead of the empty string the other variants use.
            statusText = QueryValueText(address, community, version, ResourceStrings.GetString(82442432))
            Select Case statusText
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

            ' The total counter is read with a different key than the total in the other two
            ' variants, and it is the only counter this method reports.
            totalCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82439498))

            manufacturer = ResourceStrings.GetString(82408263)
            model = QueryValueText(address, community, version, ResourceStrings.GetString(82386066))
            serialNumber = QueryValueText(address, community, version, ResourceStrings.GetString(82390088))

            ' Description and device identifier use different lookup keys from the other variants,
            ' while uptime, contact and location use the same ones.
            Dim description As String = QueryValueText(address, community, version, ResourceStrings.GetString(82392851))
            Dim deviceId As String = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))
            Dim uptime As String = QueryValueText(address, community, version, ResourceStrings.GetString(82442456))
            Dim contact As String = QueryValueText(address, community, version, ResourceStrings.GetString(82436163))
            Dim location As String = QueryValueText(address, community, version, ResourceStrings.GetString(82436187))

            ' Same line layout as the total line in the other variants, so readers of _reportLines
            ' can treat the formats alike.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCount)

            ' Supply data comes from QueryPrinterSupplies rather than repeated QueryTonerLevels
            ' calls, and no dateKey or counter values are passed to it.
            QueryPrinterSupplies(address, community, version)

            ' Unlike the other variants, alerts are refreshed before saving, so an SnmpException
            ' raised while reading alerts skips WriteXMLData and SaveInventoryReport entirely.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, serialNumber, _deviceName, _deviceSerial, totalCount)

            ' Save failures are logged and swallowed here; since this is the method's last step,
            ' nothing else is skipped.
            Try
                WriteXMLData(address, community, version, manufacturer, model, serialNumber, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, model, serialNumber, description, uptime, statusText, contact, location, address, deviceId, reserved1, reserved2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The message key differs from the one used by the other two variants' SnmpException
            ' handlers; the address and exception message follow on separate timestamped lines.
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateAndTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region 'Montadoras

End Class
