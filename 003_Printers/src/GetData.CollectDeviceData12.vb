' Collects one printer's identity, page counters and toner levels, and turns them into report
' rows, per-toner detail rows, saved supply levels and an inventory record. Both routines read the
' device first, because serialNumber and totalPages feed every row and save call that follows.
' They then build rows in the shared class lists _reportLines and _detailLines, save supplies, and
' finish with XML output and SaveInventoryReport. Both also use the class fields _deviceName,
' _deviceSerial and _dh. CollectDeviceData12 records failures in _errorLog and calls
' GravaLogError. CollectDeviceCounters discards its failures without logging them.
Imports Resources
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Management
Imports System.Text
Imports System.Net.Mail

Partial Public Class GetData

#Region "Monitoramento"

    ''' <summary>
    ''' Reads one device, fills _reportLines with counter rows and _detailLines with one row per
    ''' toner, and saves each toner level. It then gathers alerts and events, writes XML and saves
    ''' the inventory record. Text values are trimmed. Numeric text goes through CInt, which rounds
    ''' a fractional string such as "2.5" to 2 and throws InvalidCastException on non-numeric text.
    ''' The outer handler takes only SnmpException, so a cast failure in the counter section leaves
    ''' the method uncaught.
    ''' </summary>
    Private Sub CollectDeviceData12(ByVal ipAddress As String, _
                   ByVal QueueName As String, _
                   ByVal community As String, _
                   ByVal detailed As Boolean)

        ' This trace entry is written before any device query, so it appears even when the first
        ' query fails.
        _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354444))

        Try

            ' Both lists are class state shared with the rest of GetData. Clearing them here drops
            ' the previous device's rows, so after the call they hold only this device's rows.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            Dim serialNumber As String
            Dim statusText As String
            Dim readDate As String
            Dim supplyDescription As String
            Dim supplyPartNumber As String
            Dim supplyType As String
            Dim supplyLevel As Int32
            Dim supplyColor As String
            Dim totalPages As Int32
            Dim modelName As String
            Dim vendorName As String
            Dim supplySerial As String
            Dim readDay As String
            Dim colorPages As Int32
            Dim blackPages As Int32
            Dim hostName As String
            Dim firmwareVersion As String
            Dim macAddress As String
            Dim locationText As String
            Dim contactText As String

            ' reportType and reportSource are used only by SaveInventoryReport at the end.
            ' reportSource is a different resource string from the one CollectDeviceCounters
            ' passes, so records saved by the two routines carry different source values.
            Dim reportType As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82439333)

            ' readDate stamps every report, detail, XML and inventory row, while readDay goes only
            ' to SaveSupplyLevel. The two come from separate Now calls, so near midnight they can
            ' fall on different days.
            readDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            readDay = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Identity values are read first because modelName, vendorName and later serialNumber
            ' feed every row and save call below. Trim strips padding, so a returned value of "
            ' ABC " is stored as "ABC".
            modelName = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82386066)).Trim()
            ' vendorName is a fixed resource string rather than a device reading, so every record
            ' from this routine carries the same vendor.
            vendorName = ResourceStrings.GetString(82433409)
            hostName = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82347510)).Trim()
            firmwareVersion = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82442456)).Trim()

            ' Each trace line pairs a label string with the value just read, all under the same
            ' first argument, which makes the identity values visible before any counter is read.
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82396346) & modelName)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354934) & vendorName)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354919) & hostName)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354898) & firmwareVersion)

            ' The status text is trimmed before matching because Select Case compares whole
            ' strings exactly.
            statusText = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82442432)).Trim()

            ' Five raw status values are replaced with display text. Any other value falls through
            ' and is kept exactly as read after trimming.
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

            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82396235) & statusText)

            ' serialNumber is used by every later row, save and event call. MAC address, location
            ' and contact go only to the trace and to SaveInventoryReport.
            serialNumber = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82357710)).Trim()
            macAddress = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82357666)).Trim()
            locationText = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82436163)).Trim()
            contactText = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82436187)).Trim()

            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82440068) & serialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354883) & macAddress)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82396269) & locationText)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82396251) & contactText)
            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354866))

            ' totalPages feeds the first report row, colorPages, every detail row and the event
            ' lookup, so it must be read before all of them. If the returned text is not numeric,
            ' CInt throws here before any report row is added.
            totalPages = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82346648)))

            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82396216) & totalPages)

            ' Every report row shares one shape: _deviceName, _deviceSerial, readDate and
            ' serialNumber joined by the same separator string, then a counter-specific label
            ' string and the value. This code appends the label directly after serialNumber
            ' without adding a separator.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalPages)

            ' blackPages is also read as text and cast with CInt, so it fails the same way as
            ' totalPages on non-numeric text.
            blackPages = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82352847)))

            _logger.TraceLog(ResourceStrings.GetString(82356165), ResourceStrings.GetString(82354854) & blackPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & blackPages)

            ' Color pages are derived rather than read: with totalPages 1500 and blackPages 1200,
            ' colorPages is 300. If the black count exceeds the total, the negative result is
            ' written unchanged.
            colorPages = totalPages - blackPages

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorPages)

            ' Copy pages come through QueryValueInt instead of CInt on text, so the integer
            ' conversion happens inside that helper.
            Dim copyPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82356139))

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & copyPages)

            ' The scan counter has its own Try with an empty Catch. If its query or cast fails,
            ' only the scan row is left out and collection continues with the supplies.
            Try

                Dim scanPages As Int32 = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82354291)))

                Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82390642) & scanPages)

            Catch

            End Try

            ' This trace uses a different first argument from the earlier traces and marks the
            ' start of the supply section.
            _logger.TraceLog(ResourceStrings.GetString(82354470), ResourceStrings.GetString(82354813))

            ' The four toner entries run in the order cyan, magenta, yellow, black inside one Try.
            ' A failure in any entry, such as a non-numeric level in CInt, skips the remaining
            ' entries. Rows already added and levels already saved stay in place.
            Try

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82346419))
                ' Part number and supply serial are always empty on this path. They are reset for
                ' each entry so every detail row keeps the same eleven fields.
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                ' The type and color labels come from _dh, so the stored text follows whatever
                ' that object defines.
                supplyType = Me._dh.Toner

                supplyLevel = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82346378)))

                supplyColor = Me._dh.Color_Cyan

                ' The detail row has eleven fields joined by the shared separator: device name,
                ' device serial, readDate, serialNumber, totalPages, description, part number,
                ' supply serial, type, level and color. For example, a cyan level of 45 ends the
                ' row with 45 followed by the cyan color text.
                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                ' Each entry is saved right after its row is added, so a later failing entry does
                ' not undo an earlier save. The three color entries pass colorPages as the
                ' page-count argument.
                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, colorPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82351777))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = Me._dh.Toner

                supplyLevel = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82353042)))

                supplyColor = Me._dh.Color_Magenta

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, colorPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82351736))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = Me._dh.Toner

                supplyLevel = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82353005)))

                supplyColor = Me._dh.Color_Yellow

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, colorPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82351699))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = Me._dh.Toner

                supplyLevel = CInt(Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82352964)))

                supplyColor = Me._dh.Color_Black

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, totalPages, supplyPartNumber, supplyLevel)

            Catch ex As Exception

                ' The error entry is written as a banner, a timestamped heading, the IP address,
                ' the exception message and a closing banner, and then GravaLogError is called.
                ' Each timestamp comes from its own Now call.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Alerts and events are gathered whether or not the supply section failed, because its
            ' errors are caught above. The event lookup also receives serialNumber, both device
            ' fields and totalPages.
            Me.Alertas = GetDeviceAlerts(ipAddress, QueueName, community)

            Me.Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, QueueName, community, serialNumber, _deviceName, _deviceSerial, totalPages)

            ' XML and PLS output share one Try, so a failure in WriteXMLData also skips
            ' SaveInventoryReport.
            Try

                WriteXMLData(ipAddress, QueueName, community, vendorName, modelName, serialNumber, readDate)

                SaveInventoryReport(_deviceName, _deviceSerial, readDate, vendorName, modelName, serialNumber, macAddress, firmwareVersion, statusText, locationText, contactText, ipAddress, hostName, reportType, reportSource)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Only SnmpException reaches this handler. The entry has the same shape as the supply
            ' error entry but uses a different heading string.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356482))
            Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            Me._errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' This lighter routine reads more counters, all directly as integers through QueryValueInt. It
    ''' does not trim text and does not read status, location or contact. It clears only
    ''' _reportLines, and its detail rows are appended to _detailLines. Failures are discarded: the
    ''' supply and output sections have empty Catch blocks, and the outer handler swallows
    ''' SnmpException without logging.
    ''' </summary>
    Private Sub CollectDeviceCounters(ByVal ipAddress As String, _
                   ByVal QueueName As String, _
                   ByVal community As String)

        Try

            Dim serialNumber As String
            Dim readDate As String
            Dim supplyDescription As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            Dim totalPages As Integer
            Dim supplyPartNumber As String
            Dim supplyType As String
            Dim vendorName As String
            Dim modelName As String
            Dim readDay As String
            Dim supplySerial As String

            ' reportType matches CollectDeviceData12, but reportSource uses its own resource
            ' string.
            Dim reportType As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82437233)

            readDate = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            readDay = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()

            vendorName = ResourceStrings.GetString(82433409)
            ' Text values here are not trimmed, so any whitespace returned by the query is stored
            ' as is.
            modelName = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82386066))

            serialNumber = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82357710))

            Dim macAddress As String = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82357666))
            Dim firmwareVersion As String = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82442456))
            Dim hostName As String = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82347193))
            ' All counters are read before any row is built. If one of these queries throws,
            ' _reportLines is already cleared and no row from this call has been added.
            totalPages = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82346648))
            Dim copyBlackPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82352558))
            Dim copyColorPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82346689))
            Dim blackPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82352634))
            Dim colorPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82352596))
            Dim duplexPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82352349))
            ' largePages is the sum of two separate counters, for example 40 and 15 give 55. An
            ' Int32 sum beyond its range raises OverflowException under default VB overflow
            ' checks.
            Dim largePages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82355882)) + Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82355847))
            Dim scanPages As Int32 = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82355792))

            ' Rows use the same four-field prefix and label-after-serialNumber layout as
            ' CollectDeviceData12. Here the color count is read from the device instead of
            ' derived, and rows come in the order total, color, black, copy black, copy color,
            ' scan, the summed pair, and duplex.
            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & blackPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & copyBlackPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & copyColorPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82390642) & scanPages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & largePages)

            Me._reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & _
                      ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437499) & duplexPages)

            ' Supplies run black, cyan, magenta, yellow, each with its level from QueryValueInt.
            ' The empty Catch means a failing entry stops the remaining entries and leaves no log
            ' entry.
            Try

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82351658))
                ' Part number, supply serial and type are set once and reused for all four
                ' entries, because only description, level and color change between them.
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = Me._dh.Toner

                supplyLevel = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82346378))

                supplyColor = Me._dh.Color_Black

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                ' Every entry in this routine passes totalPages as the page-count argument to
                ' SaveSupplyLevel.
                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, totalPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82351621))

                supplyLevel = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82353042))

                supplyColor = Me._dh.Color_Cyan

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, totalPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82352092))

                supplyLevel = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82353005))

                supplyColor = Me._dh.Color_Magenta

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, totalPages, supplyPartNumber, supplyLevel)

                supplyDescription = Me.QueryValueText(ipAddress, QueueName, community, ResourceStrings.GetString(82352055))

                supplyLevel = Me.QueryValueInt(ipAddress, QueueName, community, ResourceStrings.GetString(82352964))

                supplyColor = Me._dh.Color_Yellow

                Me._detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & _
                          ResourceStrings.GetString(82438990) & supplyColor)

                Call Me.SaveSupplyLevel(_deviceName, _deviceSerial, readDay, modelName, vendorName, serialNumber, supplyType, supplyColor, supplyDescription, totalPages, supplyPartNumber, supplyLevel)

            Catch

            End Try

            ' Any exception from WriteXMLData or SaveInventoryReport is dropped by the empty
            ' Catch, so a failed write leaves no trace in _errorLog.
            Try

                WriteXMLData(ipAddress, QueueName, community, vendorName, modelName, serialNumber, readDate)

                ' Status, location and contact go to SaveInventoryReport as String.Empty because
                ' this routine never reads them.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, vendorName, modelName, serialNumber, macAddress, firmwareVersion, String.Empty, String.Empty, String.Empty, ipAddress, hostName, reportType, reportSource)

            Catch

            End Try

        Catch ex As SnmpException

        End Try

    End Sub

#End Region

End Class
