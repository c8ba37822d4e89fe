Imports SnmpSharpNet
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports Microsoft.Win32
Imports System.Xml.Serialization


Partial Public Class GetData


#Region "Get Data"

#Region "Declaraciones"

#End Region

    ''' <summary>
    ''' Full colour report with ten counter rows and thirteen supply records: four toner, waste
    ''' toner, four drums, four developers and fuser. Alerts, events and the two XML steps follow.
    ''' Only SnmpException is caught; any other exception leaves this method.
    ''' </summary>
    Private Sub WriteFullReport(ByVal sIPAddress As String, ByVal sCommunityRead As String, ByVal sCommunityWrite As String, ByVal bIsCounterOnly As Boolean)
        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing happens before the first query. If an SnmpException stops the run part way,
            ' rows added up to that point stay in the lists and neither XML call runs.
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379712))
            Dim serial As String
            Dim deviceType As String = ResourceStrings.GetString(82433345)
            ' Printname uses the same resource as this method's trace tag, so the detail records
            ' and the log carry one name per report family. deviceType is the same resource in all
            ' five reports, so Printname is what tells them apart.
            Dim Printname As String = ResourceStrings.GetString(82431183)
            ' serial is the value read from the device and is separate from _deviceSerial. Both
            ' appear in every row.
            serial = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82390088))

            Dim totalCount, count3 As Integer
            Dim sampleDate, reportDate, devicestatus As String
            Dim estadoprint As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439233))
            Dim PageCount As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442456))
            ' One fixed resource string is removed from the raw reply before HexToString converts
            ' it. The same two steps are applied to rom below.
            Dim coments As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim rom As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Size As String = String.Empty
            ' reportDate and sampleDate come from two separate reads of the clock with different
            ' formats. A run that crosses a second or midnight between these lines can give them
            ' different instants.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Color_Usage As String = ResourceStrings.GetString(82439336)
            Dim BW_Usage As String = ResourceStrings.GetString(82437233)
            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379703))
            ' totalCount and count3 are kept apart from the other counters because both are passed
            ' on to RecordDeviceDetail in this method.
            totalCount = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439498))
            Dim count2 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345173))
            count3 = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342247))
            Dim count4 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342558))
            Dim count5 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342507))
            Dim count6 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345134))
            Dim count7 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345044))
            Dim count8 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345466))
            Dim count9 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342111))
            ' This row's value is the sum of two queries, e.g. 1200 and 300 give 1500. The supply,
            ' summary and basic reports read the first of these keys alone for the same label.
            ' Under Visual Basic's default overflow checking, a sum past Integer.MaxValue throws
            ' OverflowException, which the SnmpException handler does not catch.
            Dim count10 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342468)) + QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82343099))
            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379679))
            devicestatus = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442432))

            ' Row layout is _deviceName, _deviceSerial, reportDate and serial joined by one shared
            ' separator resource. A label resource then sits directly between serial and the
            ' value, and this code adds no separator there.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & CStr(totalCount))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & CStr(count2))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & CStr(count3))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82343060) & CStr(count4))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82343037) & CStr(count5))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & CStr(count6))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & CStr(count7))
            ' Rows follow label order, not variable numbering: count10 goes out before count8 and
            ' count9.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82397900) & CStr(count10))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & CStr(count8))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & CStr(count9))

            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379655))
            ' The full report is the only one that passes count3 as the second counter. The other
            ' reports pass totalCount for both.
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Cyan, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Toner, Me._dh.Color_Magenta, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Toner, Me._dh.Color_Yellow, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Toner, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), Me._dh.Waste_Toner, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), Me._dh.Drum_Photoconductor, Me._dh.Color_Cyan, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), Me._dh.Drum_Photoconductor, Me._dh.Color_Magenta, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), Me._dh.Drum_Photoconductor, Me._dh.Color_Yellow, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), Me._dh.Developer, Me._dh.Color_Cyan, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), Me._dh.Developer, Me._dh.Color_Magenta, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), Me._dh.Developer, Me._dh.Color_Yellow, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), Me._dh.Developer, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, count3, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), Me._dh.Fuser, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)

            ' Alerts are read only after all counter rows and supply records are built. Alertas
            ' comes from this class and Eventos from _deviceEvents.
            Alertas = GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite)
            ' The totalCount passed here is the same value written in the first row.
            Eventos = _deviceEvents.GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite, serial, Me._deviceName, Me._deviceSerial, totalCount)
            Me.WriteXMLData(sIPAddress, sCommunityRead, sCommunityWrite, deviceType, Printname, serial, reportDate)
            ' Device-supplied text (coments, rom, estadoprint) has its commas turned into '#'
            ' before being passed on. serial, PageCount and the fixed strings go through
            ' unchanged. Size and the ninth argument are always empty here.
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, reportDate, deviceType, Printname, serial, Size, PageCount, String.Empty, coments.Replace(","c, "#"c), rom.Replace(","c, "#"c), sIPAddress, estadoprint.Replace(","c, "#"c), Color_Usage, BW_Usage)

        Catch snmpEx As SnmpSharpNet.SnmpException
            ' Only the exception message is logged, and the run ends without writing XML for this
            ' device.
            Me._logger.TraceLog(ResourceStrings.GetString(82431183), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Basic report with three counter rows and four black or no-colour supply records: toner,
    ''' drum, developer and fuser. There is no waste toner record.
    ''' </summary>
    Private Sub WriteBasicReport(ByVal sIPAddress As String, ByVal sCommunityRead As String, ByVal sCommunityWrite As String, ByVal bIsCounterOnly As Boolean)
        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379712))
            Dim serial As String
            Dim totalCount As Integer
            Dim deviceType As String = ResourceStrings.GetString(82433345)
            Dim Printname As String = ResourceStrings.GetString(82431154)
            serial = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82390088))

            Dim reportDate, devicestatus, sampleDate As String
            Dim estadoprint As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439233))
            Dim PageCount As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442456))
            Dim coments As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim rom As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Size As String = String.Empty
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Color_Usage As String = ResourceStrings.GetString(82439336)
            Dim BW_Usage As String = ResourceStrings.GetString(82437233)
            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379703))
            ' The page total comes from the key the full report reads into count2, not the one the
            ' other four reports use for totalCount.
            totalCount = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345173))
            Dim count2 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82344993))
            ' This is the same key as the first addend of count10 in the full report. Here it is
            ' read alone and written under the same label.
            Dim count3 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342468))
            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379679))
            devicestatus = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442432))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & CStr(totalCount))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & CStr(count2))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82397900) & CStr(count3))

            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379655))
            ' totalCount is passed for both counter parameters, so every supply record here uses
            ' the single total read above.
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Developer, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Fuser, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)

            Alertas = GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite)
            Eventos = _deviceEvents.GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite, serial, Me._deviceName, Me._deviceSerial, totalCount)
            Me.WriteXMLData(sIPAddress, sCommunityRead, sCommunityWrite, deviceType, Printname, serial, reportDate)
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, reportDate, deviceType, Printname, serial, Size, PageCount, String.Empty, coments.Replace(","c, "#"c), rom.Replace(","c, "#"c), sIPAddress, estadoprint.Replace(","c, "#"c), Color_Usage, BW_Usage)

        Catch snmpEx As SnmpSharpNet.SnmpException
            Me._logger.TraceLog(ResourceStrings.GetString(82431154), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Monochrome report with seven counter rows and five supply records, including waste toner. It
    ''' is the only report that rebuilds the page total when the device reports zero.
    ''' </summary>
    Private Sub WriteMonochromeReport(ByVal sIPAddress As String, ByVal sCommunityRead As String, ByVal sCommunityWrite As String, ByVal bIsCounterOnly As Boolean)
        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379712))
            Dim serial As String
            Dim totalCount As Integer
            Dim reportDate As String
            Dim deviceType As String = ResourceStrings.GetString(82433345)
            Dim Printname As String = ResourceStrings.GetString(82431129)
            serial = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82390088))

            Dim sampleDate, devicestatus As String
            Dim count2, count3, count5 As Integer
            Dim estadoprint As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439233))
            Dim PageCount As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442456))
            Dim coments As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim rom As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Size As String = String.Empty
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Color_Usage As String = ResourceStrings.GetString(82439336)
            Dim BW_Usage As String = ResourceStrings.GetString(82437233)
            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439498))
            count2 = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342855))
            count3 = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345044))
            Dim count4 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82343239))
            count5 = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342800))
            Dim count6 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345430))
            Dim count7 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342111))
            ' A reported total of zero is replaced by count2 + count3 + count5, e.g. 500 + 200 +
            ' 50 = 750. count4, count6 and count7 are not part of the sum. A non-zero total is
            ' kept as read, even if it differs from that sum.
            If totalCount.Equals(0) Then
                ' The rebuilt total is used everywhere after this point: the first row, every
                ' RecordDeviceDetail call and the event query. If all three parts are also zero,
                ' the total stays 0. A sum past Integer.MaxValue throws OverflowException, which
                ' is outside the SnmpException handler.
                totalCount = count2 + count3 + count5
            End If
            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379679))
            devicestatus = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442432))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & CStr(totalCount))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & CStr(count2))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & CStr(count3))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82342316) & CStr(count4))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437499) & CStr(count5))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & CStr(count6))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & CStr(count7))

            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379655))
            ' totalCount here may be the rebuilt sum rather than the device's own value, and it is
            ' passed for both counter parameters.
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Waste_Toner, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Developer, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), Me._dh.Fuser, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)

            Alertas = GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite)
            Eventos = _deviceEvents.GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite, serial, Me._deviceName, Me._deviceSerial, totalCount)
            Me.WriteXMLData(sIPAddress, sCommunityRead, sCommunityWrite, deviceType, Printname, serial, reportDate)
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, reportDate, deviceType, Printname, serial, Size, PageCount, String.Empty, coments.Replace(","c, "#"c), rom.Replace(","c, "#"c), sIPAddress, estadoprint.Replace(","c, "#"c), Color_Usage, BW_Usage)

        Catch snmpEx As SnmpSharpNet.SnmpException
            Me._logger.TraceLog(ResourceStrings.GetString(82431129), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Supply report with seven counter rows and four black or no-colour supply records. There is
    ''' no waste toner record.
    ''' </summary>
    Private Sub WriteSupplyReport(ByVal sIPAddress As String, ByVal sCommunityRead As String, ByVal sCommunityWrite As String, ByVal bIsCounterOnly As Boolean)
        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379712))
            Dim serial As String
            Dim totalCount As Integer
            Dim reportDate As String
            Dim deviceType As String = ResourceStrings.GetString(82433345)
            Dim Printname As String = ResourceStrings.GetString(82431117)
            serial = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82390088))

            Dim devicestatus, sampleDate As String
            Dim estadoprint As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439233))
            Dim PageCount As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442456))
            Dim coments As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim rom As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Size As String = String.Empty
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Color_Usage As String = ResourceStrings.GetString(82439336)
            Dim BW_Usage As String = ResourceStrings.GetString(82437233)
            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439498))
            Dim count2 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345134))
            Dim count3 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345044))
            ' This uses the same key and label as the basic report's third row and the first
            ' addend of the full report's count10.
            Dim count4 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342468))
            Dim count5 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82343015))
            Dim count6 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342056))
            Dim count7 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342111))
            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379679))
            devicestatus = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442432))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & CStr(totalCount))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & CStr(count2))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & CStr(count3))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82397900) & CStr(count4))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82342960) & CStr(count5))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & CStr(count6))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & CStr(count7))

            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379655))
            ' totalCount is passed for both counter parameters, as in the other single-colour
            ' reports.
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Developer, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Fuser, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)

            Alertas = GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite)
            Eventos = _deviceEvents.GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite, serial, Me._deviceName, Me._deviceSerial, totalCount)
            Me.WriteXMLData(sIPAddress, sCommunityRead, sCommunityWrite, deviceType, Printname, serial, reportDate)
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, reportDate, deviceType, Printname, serial, Size, PageCount, String.Empty, coments.Replace(","c, "#"c), rom.Replace(","c, "#"c), sIPAddress, estadoprint.Replace(","c, "#"c), Color_Usage, BW_Usage)

        Catch snmpEx As SnmpSharpNet.SnmpException
            Me._logger.TraceLog(ResourceStrings.GetString(82431117), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Summary report with six counter rows and five supply records, including waste toner.
    ''' </summary>
    Private Sub WriteSummaryReport(ByVal sIPAddress As String, ByVal sCommunityRead As String, ByVal sCommunityWrite As String, ByVal bIsCounterOnly As Boolean)
        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379712))
            Dim serial As String
            Dim totalCount As Integer
            Dim reportDate As String
            Dim deviceType As String = ResourceStrings.GetString(82433345)
            Dim Printname As String = ResourceStrings.GetString(82431058)
            serial = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82390088))

            Dim sampleDate, devicestatus As String
            Dim estadoprint As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439233))
            Dim PageCount As String = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442456))
            Dim coments As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim rom As String = HexToString(QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Size As String = String.Empty
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Color_Usage As String = ResourceStrings.GetString(82439336)
            Dim BW_Usage As String = ResourceStrings.GetString(82437233)
            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82439498))
            Dim count2 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345083))
            Dim count3 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82345044))
            Dim count4 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342468))
            ' Four queries are summed into one row, e.g. 100 + 40 + 10 + 0 = 150. A part that
            ' comes back as zero only lowers the sum. Overflow past Integer.MaxValue throws
            ' OverflowException, which is not an SnmpException and is not caught here.
            Dim count5 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342765)) + QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342726)) + QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342021)) + QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82341969))
            Dim count6 As Integer = QueryValueInt(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82342111))
            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379679))
            devicestatus = QueryValueText(sIPAddress, sCommunityRead, sCommunityWrite, ResourceStrings.GetString(82442432))

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & CStr(totalCount))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & CStr(count2))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & CStr(count3))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82397900) & CStr(count4))
            ' The full, monochrome and supply reports use this label for a single counter. Here it
            ' carries the four-part sum.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & CStr(count5))
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & CStr(count6))

            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379655))
            ' totalCount is passed for both counter parameters, so supply records use the device's
            ' total unchanged.
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), Me._dh.Toner, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), Me._dh.Waste_Toner, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), Me._dh.Drum_Photoconductor, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), Me._dh.Developer, Me._dh.Color_Black, Printname, deviceType, Me._deviceSerial, serial)
            Me.RecordDeviceDetail(sIPAddress, sCommunityRead, sCommunityWrite, sampleDate, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), Me._dh.Fuser, Me._dh.Color_Na, Printname, deviceType, Me._deviceSerial, serial)

            Alertas = GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite)
            Eventos = _deviceEvents.GetDeviceAlerts(sIPAddress, sCommunityRead, sCommunityWrite, serial, Me._deviceName, Me._deviceSerial, totalCount)
            Me.WriteXMLData(sIPAddress, sCommunityRead, sCommunityWrite, deviceType, Printname, serial, reportDate)
            Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, reportDate, deviceType, Printname, serial, Size, PageCount, String.Empty, coments.Replace(","c, "#"c), rom.Replace(","c, "#"c), sIPAddress, estadoprint.Replace(","c, "#"c), Color_Usage, BW_Usage)

        Catch snmpEx As SnmpSharpNet.SnmpException
            Me._logger.TraceLog(ResourceStrings.GetString(82431058), ResourceStrings.GetString(82379631) & snmpEx.Message)
        End Try
    End Sub

#End Region
End Class
