' Collects printer inventory data for locally attached devices and probes network addresses for
' new printers. SamsungUsb and HP_WJA_Usb read a model string through QueryValueText or
' SendSetRequest and pass it to a per-series reader. Each reader clears _reportLines, builds a
' report line, and calls SaveInventoryReport and WriteXmlDataUSB; the Samsung readers also call
' SaveSupplyLevel. USB_Nativo does the same work from XML files in a folder under the application
' directory, deletes each file once it is processed, and then uses a stored timestamp and a
' registry flag to decide whether to launch an external program. SearchNewNetworkPrinter loads or
' creates a search config file, checks the address with validarPing and validarTcpPort, and calls
' StartRead up to twice with a community chosen by isEnderecoBase. Most methods trap their
' exceptions and log them through _logger instead of passing them on.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports TorneRo.Resources.Library.Snmp_Utility
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Xml
Imports System.Xml.XPath
Imports System.Threading
Imports SnmpSharpNet
Partial Public Class GetData

    ''' <summary>
    ''' Toggles a service on the local machine rather than doing a full restart. A call issues at
    ''' most one Stop or one Start and returns without waiting for the service to reach the new
    ''' state.
    ''' </summary>
    Public Sub Restart_PSV()

        _logger.TraceLog(ResourceStrings.GetString(82558854), ResourceStrings.GetString(82555590))

        Try
            ' The Using block disposes the controller even when Stop or Start throws. The
            ' exception still reaches the outer Catch and is logged.
            Using SCP_PSV As New ServiceProcess.ServiceController(ResourceStrings.GetString(82555566), My.Computer.Name)
            Dim SCP_Status As String = SCP_PSV.Status.ToString
            _logger.TraceLog(ResourceStrings.GetString(82558854), ResourceStrings.GetString(82555533) & SCP_Status)

            ' The status is upper-cased before it is compared, so a case only matches if its
            ' resource string is upper-case. Any status that matches neither case, such as a
            ' pending state, falls through and nothing happens.
            Select Case SCP_Status.ToUpper
                Case ResourceStrings.GetString(82555507)
                    _logger.TraceLog(ResourceStrings.GetString(82558854), ResourceStrings.GetString(82555487))
                    SCP_PSV.Stop()
                Case ResourceStrings.GetString(82555489)
                    _logger.TraceLog(ResourceStrings.GetString(82558854), ResourceStrings.GetString(82555457))
                    SCP_PSV.Start()
            End Select
            End Using
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82558854), ResourceStrings.GetString(82555445) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the model text once and sends it, unchanged, to a series-specific reader.
    ''' </summary>
    Public Sub SamsungUsb()

        Try


            Dim Detalhe_Modelo As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82407517))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82396346) & Detalhe_Modelo)


            ' Only an exact, case-sensitive match goes to the series reader. Every other value,
            ' including an empty reply, goes to USB_Samsung_Unknow, which decides for itself
            ' whether to stop.
            Select Case Detalhe_Modelo

                Case ResourceStrings.GetString(82555890)
                    USB_M337x_387x_407x_Series(Detalhe_Modelo)
                Case Else

                    USB_Samsung_Unknow(Detalhe_Modelo)

            End Select
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555857) & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the model, removes five fixed substrings from the raw reply, decodes the remainder
    ''' from hex, and trims it before matching.
    ''' </summary>
    Public Sub HP_WJA_Usb()
        Try


            Dim Detalhe_Modelo As String

            Detalhe_Modelo = HexToString(SendSetRequest(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82555845)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty)).Trim

            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82396346) & Detalhe_Modelo)

            ' Select Case True runs the first branch whose condition is True. With a single
            ' branch, a model that does not contain the key produces only the trace line and no
            ' report.
            Select Case True
                Case (Detalhe_Modelo.Contains(ResourceStrings.GetString(82555785))) ' Serie P3010 series
                    ' The model name passed on is a fixed resource string, not the text that was
                    ' read.
                    USB_HP_P3010_Series(ResourceStrings.GetString(82413487))
            End Select
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82555857) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads serial, page count, toner and location values from the device, then records inventory
    ''' and the supply level. _reportLines is shared state: it is cleared here and ends up holding
    ''' this device's single line.
    ''' </summary>
    Public Sub USB_M337x_387x_407x_Series(ByVal Modelo As String)
        Try

            _reportLines.Clear()

            Dim Detalhe_Serial As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82390088))


            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82440068) & Detalhe_Serial)

            Dim DefaultComm As String = ResourceStrings.GetString(82402837)

            ' CInt throws on a non-numeric reply. That happens before SaveInventoryReport, so
            ' nothing is recorded for the device, and the Catch only logs the error.
            Dim PageCount_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82439498)))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82396216) & CStr(PageCount_Offset))

            ' Two timestamps in two formats are taken from separate Date.Now calls. Data goes to
            ' the inventory and XML output, and Hora goes to SaveSupplyLevel.
            Dim Data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim Hora As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial.Trim & ResourceStrings.GetString(82436922) & CStr(PageCount_Offset))
            ' Device details and the XML file are written before the toner readings are taken. A
            ' failure in the toner part still leaves them recorded, and only SaveSupplyLevel is
            ' skipped.
            SaveInventoryReport(_deviceName, _deviceSerial, Data, DefaultComm, Modelo, Detalhe_Serial.Trim, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(Detalhe_Serial.Trim, DefaultComm, Modelo, Data)


            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555761))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555742))


            Dim Toner_Black_Offset As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82403079))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82440068) & Toner_Black_Offset)

            Dim Location_Comment_Offset As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82399398))
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82552048) & Location_Comment_Offset)

            ' The detail text is the location value placed between two fixed resource strings.
            Dim Toner_Black_Details As String = ResourceStrings.GetString(82555715) & Location_Comment_Offset & ResourceStrings.GetString(82385937)
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82551554) & Toner_Black_Details)


            Dim Page_ULD_Color_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82442339)))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555703) & CStr(Page_ULD_Color_Offset))

            Dim Page_MID_Color_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82442309)))
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82552045) & CStr(Page_MID_Color_Offset))

            ' The / operator divides as Double before scaling. For example, 1500 / 6000 * 100
            ' gives 25, and 2 / 3 * 100 gives 66.67, which CInt rounds to 67. A zero denominator
            ' gives Infinity or NaN, CInt throws, and SaveSupplyLevel is skipped, but the
            ' inventory already written stays in place.
            Dim Percent_Toner_Remaind As Integer = CInt((Page_MID_Color_Offset / Page_ULD_Color_Offset) * 100)
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555683) & CStr(Percent_Toner_Remaind))

            SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Modelo, DefaultComm, Detalhe_Serial.Trim, _dh.Toner, _dh.Color_Black, Toner_Black_Details, PageCount_Offset, Toner_Black_Offset, Percent_Toner_Remaind)

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555665))
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82556150), ResourceStrings.GetString(82555857) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as USB_M337x_387x_407x_Series. It adds an early return for one
    ''' specific model value, and its Catch logs under a different category.
    ''' </summary>
    Public Sub USB_Samsung_Unknow(ByVal Modelo As String)

        Try

            ' The model is trimmed and upper-cased before this check, so the comparison ignores
            ' case and surrounding spaces. When it matches, the method returns before _reportLines
            ' is cleared, so the previous contents are kept.
            If Modelo.Trim.ToUpper.Equals(ResourceStrings.GetString(82556097)) Then
                Exit Sub
            End If


            _reportLines.Clear()

            Dim Detalhe_Serial As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82390088))


            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82440068) & Detalhe_Serial)

            Dim DefaultComm As String = ResourceStrings.GetString(82402837)

            Dim PageCount_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82439498)))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82396216) & CStr(PageCount_Offset))

            Dim Data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim Hora As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial.Trim & ResourceStrings.GetString(82436922) & CStr(PageCount_Offset))
            ' Only this call receives the trimmed community. WriteXmlDataUSB below receives it
            ' untrimmed.
            SaveInventoryReport(_deviceName, _deviceSerial, Data, DefaultComm.Trim, Modelo, Detalhe_Serial.Trim, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(Detalhe_Serial.Trim, DefaultComm, Modelo, Data)


            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555761))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555742))


            Dim Toner_Black_Offset As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82403079))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82440068) & Toner_Black_Offset)

            Dim Location_Comment_Offset As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82399398))
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82552048) & Location_Comment_Offset)

            Dim Toner_Black_Details As String = ResourceStrings.GetString(82555715) & Location_Comment_Offset & ResourceStrings.GetString(82385937)
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82551554) & Toner_Black_Details)


            Dim Page_ULD_Color_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82442339)))

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555703) & CStr(Page_ULD_Color_Offset))

            Dim Page_MID_Color_Offset As Integer = CInt(QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82442309)))
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82552045) & CStr(Page_MID_Color_Offset))

            Dim Percent_Toner_Remaind As Integer = CInt((Page_MID_Color_Offset / Page_ULD_Color_Offset) * 100)
            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555683) & CStr(Percent_Toner_Remaind))

            SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Modelo, DefaultComm, Detalhe_Serial.Trim, _dh.Toner, _dh.Color_Black, Toner_Black_Details, PageCount_Offset, Toner_Black_Offset, Percent_Toner_Remaind)

            _logger.TraceLog(ResourceStrings.GetString(82555392), ResourceStrings.GetString(82555665))

        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82556090), ResourceStrings.GetString(82555857) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records inventory only. No toner or supply reading is taken and SaveSupplyLevel is not
    ''' called.
    ''' </summary>
    Public Sub USB_HP_P3010_Series(ByVal Modelo As String)

        _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82556069))

        Try

            _reportLines.Clear()

            ' The serial is decoded the same way as the model in HP_WJA_Usb, but it is not trimmed
            ' afterwards. Any padding left by HexToString reaches the report line and both save
            ' calls.
            Dim Detalhe_Serial As String = HexToString(SendSetRequest(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82556036)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82440068) & Detalhe_Serial)


            ' Uses a different community resource from the Samsung readers.
            Dim DefaultComm As String = ResourceStrings.GetString(82433432)

            ' The raw SendSetRequest reply goes straight to CInt without the substring removal and
            ' hex decoding applied to the serial. A non-numeric reply throws here, and nothing is
            ' recorded.
            Dim Pagecount_Offset As Integer = CInt(SendSetRequest(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82555997)))


            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82396216) & CStr(Pagecount_Offset))

            Dim Data As String = Format(Date.Now, ResourceStrings.GetString(82439080))


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial & ResourceStrings.GetString(82436922) & CStr(Pagecount_Offset))
            SaveInventoryReport(_deviceName, _deviceSerial, Data, DefaultComm, Modelo, Detalhe_Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(Detalhe_Serial, DefaultComm, Modelo, Data)

            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82555761))

        Catch ex As Exception

            _logger.TraceLog(ResourceStrings.GetString(82555802), ResourceStrings.GetString(82555857) & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Processes queued device files, then runs the restart check. The restart check runs even when
    ''' the folder is empty or every file fails.
    ''' </summary>
    Public Sub USB_Nativo()
        Try

            ' Creating the folder when it is missing lets GetFiles below return an empty array
            ' instead of throwing.
            If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82555965)).Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82555965))
            End If

            Dim Printers_Models As String() = Directory.GetFiles(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82555965), ResourceStrings.GetString(82555951))


            Dim X As Integer = 0

            ' Each file has its own Try. A file that fails to load or parse is logged and left on
            ' disk, so the next call picks it up again, and the loop moves on to the next file.
            While X < Printers_Models.Length

                Dim tmp As String = Printers_Models(X)

                Try

                    _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82555909) & System.IO.Path.GetFileName(tmp))

                    ' Both shared lists are reset for each file, so every file starts with empty
                    ' report and detail lists.
                    _reportLines.Clear()
                    _detailLines.Clear()

                    Dim XmlSvr As XmlDocument

                    XmlSvr = New XmlDocument
                    ' Setting XmlResolver to Nothing stops Load from fetching external DTDs or
                    ' entities referenced by the file.
                    XmlSvr.XmlResolver = Nothing

                    XmlSvr.Load(tmp)

                    ' Every field is read as a child of the same root node. If the root or a child
                    ' is missing, SelectSingleNode returns Nothing, the .InnerText access throws,
                    ' and the file is skipped.
                    Dim Data As String = XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82414792)).InnerText

                    Dim DefaultComm As String = XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556386)).InnerText

                    Dim Modelo As String = XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82391652)).InnerText

                    Dim Detalhe_Serial As String = XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82414828)).InnerText

                    ' Each of the four counters goes through CInt, so a non-numeric value skips
                    ' the whole file before anything is written.
                    Dim PageCount_Offset As Integer = CInt(XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556369)).InnerText)
                    Dim Toner_Black_Offset As Integer = CInt(XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556362)).InnerText)
                    Dim Page_ULD_Color_Offset As Integer = CInt(XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556349)).InnerText)
                    Dim Page_MID_Color_Offset As Integer = CInt(XmlSvr.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556333)).InnerText)

                    ' Four lines are added per file, one for each counter. They share the device,
                    ' serial and date prefix and differ only in the separator resource and the
                    ' value.
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial & ResourceStrings.GetString(82436922) & CStr(PageCount_Offset))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial & ResourceStrings.GetString(82443894) & CStr(Page_ULD_Color_Offset))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial & ResourceStrings.GetString(82443870) & CStr(Toner_Black_Offset))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Detalhe_Serial & ResourceStrings.GetString(82396728) & CStr(Page_MID_Color_Offset))

                    'Salvando Arquivo XML
                    SaveInventoryReport(_deviceName, _deviceSerial, Data, DefaultComm, Modelo, Detalhe_Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    WriteXmlDataUSB(Detalhe_Serial, DefaultComm, Modelo, Data)

                    ' The file is deleted only after both writes succeed. A failure in either
                    ' write leaves the file to be retried.
                    My.Computer.FileSystem.DeleteFile(tmp)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82551911) & System.IO.Path.GetFileName(tmp) & ResourceStrings.GetString(82415561) & ex.Message)
                End Try


                X += 1
            End While

            Try

                _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556326))

                ' This block decides, from the minutes elapsed since a stored time, whether to run
                ' the external program.
                Dim Data As Date = DateTime.Now

                Dim Intervalo As Date


                Try
                    Dim tmp_Date As New XmlDocument
                    tmp_Date.XmlResolver = Nothing
                    tmp_Date.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82556285))
                    Dim Intervalo_Texto As String = tmp_Date.SelectSingleNode(ResourceStrings.GetString(82556392)).SelectSingleNode(ResourceStrings.GetString(82556258)).InnerText
                    Intervalo = CDate(Intervalo_Texto)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556244) & ex.Message)
                    ' When the timestamp file is missing or unreadable, the fallback time is set
                    ' 30 minutes back. The difference is then 30, which passes the greater-than-29
                    ' test below, so a missing file leads to the restart branch whenever the
                    ' registry flag allows it.
                    Intervalo = DateAdd(DateInterval.Minute, -30, Data)
                End Try

                ' The test needs a gap of at least 30 whole minutes. For example, a stored 10:00
                ' checked at 10:29 gives 29 and is skipped, while 10:30 gives 30 and goes on to
                ' the registry check.
                If DateDiff(DateInterval.Minute, Intervalo, Data) > 29 Then


                    ' GetValue returns the False default when the value is absent and Nothing when
                    ' the key is absent. CBool turns Nothing into False, so only a value that
                    ' converts to True enables the launch.
                    Dim Restart As Boolean = CBool(My.Computer.Registry.GetValue(ResourceStrings.GetString(82548014), ResourceStrings.GetString(82556200), False)).Equals(True)


                    If Restart Then
                        _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556187) & CStr(DateDiff(DateInterval.Minute, Intervalo, Data)) & ResourceStrings.GetString(82556650))

                        ' Shell starts the program and returns without waiting for it to exit.
                        Shell(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82556635))
                    Else
                        _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556610))
                    End If
                Else
                    _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556562) & CStr(DateDiff(DateInterval.Minute, Intervalo, Data)) & ResourceStrings.GetString(82556650))
                End If

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556486) & ex.Message)
            End Try


        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82555935), ResourceStrings.GetString(82556425) & ex.Message)
        End Try
    End Sub

#Region " Utility "
    ''' <summary>
    ''' Concatenates every match of a fixed pattern, in order, and drops the text between matches.
    ''' Input with no matches gives an empty string.
    ''' </summary>
    Public Function onlyNumber(ByVal valor As String) As String
        Dim exReg As Regex = New Regex(ResourceStrings.GetString(82556907))
        Dim SB As StringBuilder = New StringBuilder

        For Each elementos As Match In exReg.Matches(valor)
            SB.Append(elementos.Value)
        Next

        Return SB.ToString
    End Function
    ''' <summary>
    ''' Returns the first capture group of the first match, or an empty string when nothing matches.
    ''' If the pattern has no group 1, a match also gives an empty string.
    ''' </summary>
    Public Function GetRegex(ByVal Texto As String, ByVal RegexPattern As String) As String
        Dim Target As String = Texto
        Dim Pattern As String = RegexPattern

        Dim M As Match = Regex.Match(Target, Pattern)
        If M.Success Then
            Dim Valor As String = M.Groups(1).Value

            Return (Valor)
        Else
            Return String.Empty
        End If

    End Function
#End Region

    ''' <summary>
    ''' Returns the formatted model and serial for an address. It returns an empty string when the
    ''' address fails the ping check, fails both port checks, or any step throws.
    ''' </summary>
    Public Function SearchNewNetworkPrinter(ByVal Endereco As String) As String

        _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82556879))
        Dim UsePing As Boolean = False
        Dim PingTimeOut As Integer = 0

        Dim UseTcpPort As Boolean = False
        Dim TcpPort As Integer = 0

        Dim DefaultComm As String = ResourceStrings.GetString(82412303)

        ' These are cleared so that the checks after StartRead reflect only this address.
        PJA_Modelo = String.Empty
        PJA_Serial = String.Empty

        _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82556812) & Endereco)

        Dim Exists As Boolean = File.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82556762))
        If Exists.Equals(False) Then
            ' The defaults are written only when the file is missing. An existing file is loaded
            ' as it is, even if it is incomplete.
            CreateSearchConfigFile(True, 500, True, 150, True, 150, ResourceStrings.GetString(82412303))
        End If

        Dim Xml As XmlDocument
        Dim Result As String = String.Empty

        Try
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82556738))

            Xml = New XmlDocument
            Xml.XmlResolver = Nothing
            Xml.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82556762))
            ' Every setting is parsed with CBool or CInt, so a malformed value throws. The whole
            ' search then returns an empty string instead of falling back to the defaults set
            ' above.
            UsePing = CBool(Xml.SelectSingleNode(ResourceStrings.GetString(82556702)).SelectSingleNode(ResourceStrings.GetString(82556685)).InnerText)
            PingTimeOut = CInt(Xml.SelectSingleNode(ResourceStrings.GetString(82556702)).SelectSingleNode(ResourceStrings.GetString(82556678)).InnerText)
            UseTcpPort = CBool(Xml.SelectSingleNode(ResourceStrings.GetString(82556702)).SelectSingleNode(ResourceStrings.GetString(82561259)).InnerText)
            TcpPort = CInt(Xml.SelectSingleNode(ResourceStrings.GetString(82556702)).SelectSingleNode(ResourceStrings.GetString(82561241)).InnerText)
            DefaultComm = Xml.SelectSingleNode(ResourceStrings.GetString(82556702)).SelectSingleNode(ResourceStrings.GetString(82561227)).InnerText

            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561203))


            Dim regXml As New XmlDocument
            regXml.XmlResolver = Nothing
            regXml.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82561145))
            ' The user name and password come from a separate XML file and are passed to both
            ' StartRead calls.
            Dim User As String = regXml.SelectSingleNode(ResourceStrings.GetString(82414402)).SelectSingleNode(ResourceStrings.GetString(82414336)).InnerText
            Dim Pwd As String = regXml.SelectSingleNode(ResourceStrings.GetString(82414402)).SelectSingleNode(ResourceStrings.GetString(82414846)).InnerText


            Dim Ping As Boolean = validarPing(Endereco, UsePing, PingTimeOut)
            If Ping.Equals(True) Then
                ' The value read into TcpPort is passed as the timeout argument, and the port
                ' numbers are fixed. OrElse tries 515 only when 9100 does not report True.
                Dim TcpPortClosed As Boolean = validarTcpPort(Endereco, UseTcpPort, 9100, TcpPort)
                If TcpPortClosed.Equals(True) OrElse validarTcpPort(Endereco, UseTcpPort, 515, TcpPort).Equals(True) Then


                    ' The first read uses the per-address community, if a file exists for this
                    ' address. A second read with the default community follows only when both
                    ' model and serial are still unread ("PJA").
                    StartRead(Endereco, isEnderecoBase(Endereco, DefaultComm), ResourceStrings.GetString(82414568), False, User, Pwd)


                    ' The second read happens only when both values are "PJA". If either one was
                    ' read, the first result is used as it is.
                    If PJA_Serial.Equals("PJA") And PJA_Modelo.Equals("PJA") Then

                        StartRead(Endereco, DefaultComm, ResourceStrings.GetString(82414568), False, User, Pwd)

                        If PJA_Modelo.Equals("PJA") And PJA_Serial.Equals("PJA") Then

                            ' When both reads fail, the first field comes from a single direct
                            ' query using the per-address community, and the second field is a
                            ' fixed resource string.
                            Result = String.Format(ResourceStrings.GetString(82561131), QueryValueText(Endereco, isEnderecoBase(Endereco, DefaultComm), ResourceStrings.GetString(82414568), ResourceStrings.GetString(82386066)), ResourceStrings.GetString(82413855))
                        Else

                            Result = String.Format(ResourceStrings.GetString(82561131), PJA_Modelo, PJA_Serial)

                        End If
                    Else

                        Result = String.Format(ResourceStrings.GetString(82561131), PJA_Modelo, PJA_Serial)
                    End If
                End If
            End If

            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561117) & Result)
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561101) & ex.Message)
            Result = String.Empty
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' Writes one root element with five child values. Each element name matches one that
    ''' SearchNewNetworkPrinter reads back. The useLpr and lprTimeOut parameters are not written.
    ''' </summary>
    Public Sub CreateSearchConfigFile(ByVal usePing As Boolean, ByVal pingTimeOut As Integer, ByVal useRaw As Boolean, ByVal rawTimeOut As Integer, ByVal useLpr As Boolean, ByVal lprTimeOut As Integer, ByVal defaultCommunity As String)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561079))

            ' Passing Nothing as the encoding makes XmlTextWriter use its UTF-8 default. The file
            ' is overwritten if it already exists.
            Dim Xml As New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82556762), Nothing)
            Xml.WriteStartDocument()
            Xml.Formatting = Formatting.Indented

            Xml.WriteStartElement(ResourceStrings.GetString(82556702))
            ' CStr on a Boolean gives "True" or "False", which CBool parses back when the file is
            ' loaded.
            Xml.WriteElementString(ResourceStrings.GetString(82556685), CStr(usePing))
            Xml.WriteElementString(ResourceStrings.GetString(82556678), CStr(pingTimeOut))
            Xml.WriteElementString(ResourceStrings.GetString(82561259), CStr(useRaw))
            Xml.WriteElementString(ResourceStrings.GetString(82561241), CStr(rawTimeOut))
            Xml.WriteElementString(ResourceStrings.GetString(82561227), defaultCommunity)
            Xml.WriteEndElement()

            Xml.Close()
        Catch ex As Exception
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561024) & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when ping checking is turned off, so a disabled check counts as a pass. A ping
    ''' that throws, for example on an unresolvable name, counts as a failure.
    ''' </summary>
    Public Function validarPing(ByVal Endereco As String, ByVal UsePing As Boolean, ByVal PingTimeOut As Integer) As Boolean
        If UsePing.Equals(True) Then
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561496) & CStr(PingTimeOut))
            Try
                Dim Ping As Boolean = My.Computer.Network.Ping(Endereco, PingTimeOut).Equals(True)
                If Ping Then
                    _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561463))
                    Return True
                Else
                    _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561444))
                    Return False
                End If
            Catch
                Return False
            End Try
        Else
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561402))
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True when port checking is off. Otherwise it returns True only when a connection
    ''' completes within TimeOut milliseconds.
    ''' </summary>
    Public Function validarTcpPort(ByVal Endereco As String, ByVal useTcpPort As Boolean, ByVal TcpPort As Integer, ByVal TimeOut As Integer) As Boolean
        If useTcpPort.Equals(True) Then
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561382) & CStr(TcpPort) & ResourceStrings.GetString(82561347) & CStr(TimeOut))
            Try
                _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561333))
                Using s As New System.Net.Sockets.TcpClient
                    _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561289))

                    Dim Resultado As IAsyncResult = s.BeginConnect(Endereco, TcpPort, Nothing, Nothing)
                    ' WaitOne returns False on timeout, and the method returns False without
                    ' waiting for the pending connect. Disposing the client at the end of the
                    ' Using block closes it.
                    Dim WaitForTimeOut As Boolean = Resultado.AsyncWaitHandle.WaitOne(TimeOut, True)
                    If WaitForTimeOut Then
                        ' A completed wait can still mean the connection was refused. EndConnect
                        ' then throws, and the Catch returns False.
                        s.EndConnect(Resultado)
                        _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561775))
                        Return True
                    Else
                        _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561731))
                        Return False
                    End If
                End Using
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561710) & ex.Message)
                Return False
            End Try
        Else
            _logger.TraceLog(ResourceStrings.GetString(82556903), ResourceStrings.GetString(82561670) & CStr(TcpPort))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the community stored in the per-address file when that file exists and can be read.
    ''' If the file is missing, cannot be parsed, or lacks the node, the DefaultComm passed in is
    ''' returned.
    ''' </summary>
    Public Function isEnderecoBase(ByVal Endereco As String, ByVal DefaultComm As String) As String
        ' The address is appended directly to the folder path to form the file name, so each
        ' address has its own file.
        If File.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82544165) & Endereco).Equals(True) Then
            Try
                Dim toRead As New XmlDocument
                toRead.XmlResolver = Nothing
                toRead.Load(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82544165) & Endereco)
                Return toRead.SelectSingleNode(ResourceStrings.GetString(82391628)).SelectSingleNode(ResourceStrings.GetString(82544144)).InnerText
            Catch
                Return DefaultComm
            End Try
        Else
            Return DefaultComm
        End If
    End Function


End Class
