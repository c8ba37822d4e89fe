' Reads printer page counters and supply levels from local files or from a status string, and
' turns them into semicolon-separated report lines, inventory records and supply-level records
' through helpers of the partial GetData class. Brother_XML_Engine reads one summary file and
' emits four counter lines. OKI_USB walks the .xml files in a folder taken from the registry,
' pulls model, serial, page counts and toner percentages from platform nodes, then renames,
' encrypts and deletes the processed files and moves .TRACK files aside. AddSupplyReadings slices
' fixed-width hex fields out of a status string for seven supplies and saves each one. The readers
' share _reportLines, _logger and the _dh labels, and most steps swallow their own errors so one
' bad field or file does not stop the rest.
Imports System.IO
Imports System.Xml
Imports TorneRo.Resources
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Printers USB"
    ''' <summary>
    ''' Builds the counter lines for one device from ReportsNetwork.Xml under the application
    ''' folder. If the folder cannot be created, or the summary comes back as Nothing, no lines, USB
    ''' data or inventory record are written.
    ''' </summary>
    Public Sub Brother_XML_Engine(ByVal Parceiro As String, ByVal Cliente As String)

        Dim ResumoContadores As PrinterUsbReport
        Dim DateTimeQuery As String

        ' Creates the ReportsNetwork folder under the application directory; a failure here
        ' returns before _reportLines is touched.
        If Directory.Exists(String.Empty).Equals(False) Then
            Try
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\ReportsNetwork")
            Catch
                Exit Sub
            End Try
        End If

        ' Cleared before the Try, so a failed or empty read leaves the buffer empty rather than
        ' holding the previous device's lines.
        _reportLines.Clear()

        Try
            ' Captured once so all four report lines, the USB data and the inventory record carry
            ' the same timestamp.
            DateTimeQuery = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            ResumoContadores = LerResumoXmlBrother(String.Format("{0}\ReportsNetwork\ReportsNetwork.Xml", My.Application.Info.DirectoryPath))

            ' LerResumoXmlBrother returning Nothing means nothing is logged or saved. Any
            ' exception in this block is dropped by the empty Catch with no trace entry.
            If ResumoContadores IsNot Nothing Then
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Modelo:{0}", ResumoContadores.ModelName))
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Serial:{0}", ResumoContadores.SerialNumber))
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Página Total:{0}", ResumoContadores.TotalPages))
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Página Color:{0}", ResumoContadores.ColorPages))
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Página Mono:{0}", ResumoContadores.MonochromePages))
                _logger.TraceLog("BrotherXmlPrinter:", String.Format("Página Scanned:{0}", ResumoContadores.ScannedTotal))

                ''atribui valores nas variaveis...
                _reportLines.Add(Parceiro & ";" & Cliente & ";" & DateTimeQuery & ";" & ResumoContadores.SerialNumber & ";Copiadora (P&B);Contador_Total;" & ResumoContadores.TotalPages)
                ' Each line is Parceiro;Cliente;timestamp;serial;meter label;counter kind;value.
                ' Together with the line above, the four lines come in a fixed order: total,
                ' color, monochrome, scanned.
                _reportLines.Add(Parceiro & ";" & Cliente & ";" & DateTimeQuery & ";" & ResumoContadores.SerialNumber & ";Copiadora (Color);Contador_Total;" & ResumoContadores.ColorPages)
                _reportLines.Add(Parceiro & ";" & Cliente & ";" & DateTimeQuery & ";" & ResumoContadores.SerialNumber & ";Copiadora (P&B);Contador_Colecao;" & ResumoContadores.MonochromePages)
                _reportLines.Add(Parceiro & ";" & Cliente & ";" & DateTimeQuery & ";" & ResumoContadores.SerialNumber & ";Scanner;Contador_Total;" & ResumoContadores.ScannedTotal)

                ' "Contador_PB" goes in the part-code position of both calls, in the same place
                ' where OKI_USB passes its own part code.
                WriteXmlDataUSB(ResumoContadores.SerialNumber, "Contador_PB", ResumoContadores.ModelName, DateTimeQuery)

                SaveInventoryReport(Parceiro, Cliente, DateTimeQuery, "Contador_PB", ResumoContadores.ModelName, ResumoContadores.SerialNumber, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ";Leitura via Arquivo;0", String.Empty, "OK", "OK")
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Records seven supply levels for the device held in _deviceName and _deviceSerial, which must
    ''' be set before the call; the arguments only supply model, serial reference, counters and the
    ''' raw status text. Each supply sits in its own Try, so a marker missing from Status skips only
    ''' that supply.
    ''' </summary>
    Private Sub AddSupplyReadings(ByVal ModelNameReference As String, ByVal SerialNumberReference As String,
                                  ByVal CounterPb As Integer, ByVal CounterColor As Integer, ByVal Status As String)

        Try

            Dim PartCode, SerialDoc, ItemName As String
            Dim PowderRemaining As Integer
            Dim PowderPercent, DateTimeQuery, Marca As String
            ' Passed where SaveSupplyLevel takes the long serial, identical for all seven records.
            Dim LongSerial As String = "Contador_PB"

            DateTimeQuery = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            ' Commas become spaces before parsing. The replacement keeps the string length, so the
            ' fixed offsets used below still land on the same characters.
            Status = Status.Replace(","c, " "c)

            ' A zero color counter falls back to the mono counter, so the cyan, magenta and yellow
            ' records never carry 0 when a mono count exists.
            If CounterColor.Equals(0) Then
                CounterColor = CounterPb
            End If

            ' Black toner block; the three that follow reuse the mono counter, and the last three
            ' use CounterColor.
            Try
                PartCode = "17012223"
                SerialDoc = String.Empty
                Marca = String.Empty
                ItemName = _dh.Toner
                ' Finds the marker in Status, takes 20 characters from there, keeps characters 15
                ' to 19, strips null characters, parses them as hex and divides by 100; CInt then
                ' rounds to the nearest integer, with halves going to the even number. Example:
                ' "02710" is 10000, which gives 100. A missing marker makes IndexOf return -1 and
                ' Substring throw, so the Catch skips this supply. Text that is not hex makes
                ' Convert throw in the same way.
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012223"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)
                PowderPercent = _dh.Color_Black

                ' The trace mirrors the saved fields in order, so it can be checked against the
                ' stored record.
                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterPb & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterPb, SerialDoc, PowderRemaining)
            Catch
            End Try

            Try
                ItemName = _dh.Drum_Photoconductor
                PartCode = "17012307"
                SerialDoc = String.Empty
                PowderPercent = _dh.Color_Black
                Marca = String.Empty
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012291"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterPb & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterPb, SerialDoc, PowderRemaining)
            Catch
            End Try

            Try
                ItemName = _dh.Laser
                PartCode = "17012282"
                SerialDoc = String.Empty
                PowderPercent = _dh.Color_Na
                Marca = String.Empty
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012269"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterPb & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterPb, SerialDoc, PowderRemaining)
            Catch
            End Try

            Try
                ItemName = _dh.Fuser
                PartCode = "17012261"
                SerialDoc = String.Empty
                PowderPercent = _dh.Color_Na
                Marca = String.Empty
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012248"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterPb & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterPb, SerialDoc, PowderRemaining)
            Catch
            End Try

            ' The color toner blocks add a document serial from _dh and a brand, and pass
            ' CounterColor instead of CounterPb as the counter.
            Try
                PartCode = "17012173"
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                Marca = "Colorado"
                ItemName = _dh.Toner
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012160"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)
                PowderPercent = _dh.Color_Cyan

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterColor & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterColor, SerialDoc, PowderRemaining)
            Catch
            End Try

            Try
                PartCode = "17012151"
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                Marca = "Colorado"
                ItemName = _dh.Toner
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012123"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)
                PowderPercent = _dh.Color_Magenta

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterColor & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterColor, SerialDoc, PowderRemaining)
            Catch
            End Try

            Try
                PartCode = "17012118"
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                Marca = "Colorado"
                ItemName = _dh.Toner
                PowderRemaining = CInt(Convert.ToInt32(Status.Substring(Status.IndexOf("17012103"), 20).Substring(15, 5).Replace(vbNullChar, String.Empty), 16) / 100)
                PowderPercent = _dh.Color_Yellow

                _logger.TraceLog("PowderColorSoFt:", _deviceName & ";" & _deviceSerial & ";" & DateTimeQuery & ";" & SerialNumberReference & ";" & CounterColor & ";" & PartCode & ";" & SerialDoc & ";" & Marca & ";" & ItemName & ";" & PowderRemaining & ";" & PowderPercent)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeQuery, ModelNameReference, LongSerial, SerialNumberReference, ItemName, PowderPercent, PartCode, CounterColor, SerialDoc, PowderRemaining)
            Catch
            End Try

        Catch ex As SnmpException
            ' Only SnmpException reaches this handler. Other exceptions raised outside the inner
            ' Try blocks propagate; for example, a Nothing Status throws NullReferenceException at
            ' the Replace call.
            _logger.TraceLog("PowderColorSoFt:", "Não tem com acessar o dispositivo.")
            _logger.TraceLog("PowderColorSoFt:", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Leitor de arquivo XML
    ''' </summary>
    Public Sub OKI_USB(ByVal Parceiro As String, ByVal Cliente As String)

        ' Processes the .xml files of one folder, one file per outer pass. Every error inside is
        ' logged by the outer Catch, and Restart_PSV still runs afterwards.
        Try

            Dim Node As XmlNode
            Dim SerialNumber As String
            Dim PagesPreto As Integer
            Dim ModelName As String
            Dim FilesInDir, FilesInDirDelete As ArrayList
            Dim Index As Integer
            Dim DataQuery, PartCode As String
            Dim IndexFilesInDirDelete As Integer
            Dim DateTimeAuditoria As String
            Dim CounterPb, IndexFileInDirMove As Integer

            Dim FileDirectory As String

            Dim PagesColor, TonerPreto, TonerCyan, TonerMagenta, TonerYellow As Integer
            Dim DataRegistryXml As DateTime

            ' Reads a registry value named by resource strings, removes one resource-string
            ' fragment, keeps its directory part and appends another fragment. A missing value
            ' makes ToString throw, which ends the method through the outer Catch.
            FileDirectory = IO.Path.GetDirectoryName(My.Computer.Registry.GetValue(ResourceStrings.GetString(82558972), ResourceStrings.GetString(82552806), Nothing).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty)) & ResourceStrings.GetString(82558890)

            ''-------------- Lê arquivos com final ".xml" --------------------------------
            FilesInDir = New ArrayList
            FilesInDir.Clear()
            FilesInDir.AddRange(Directory.GetFiles(FileDirectory, "*.xml"))
            ' ArrayList.Sort uses the default comparer, so files are handled in culture-aware name
            ' order.
            FilesInDir.Sort()

            Dim FilesInDirMove As ArrayList

            For Index = 0 To FilesInDir.Count - 1

                Dim XmlResult As New XmlDocument
                XmlResult.Load(FilesInDir.Item(Index))

                ' Both timestamps start as now and are replaced below only if the root's
                ' approx_time_utc attribute parses.
                DataQuery = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                DateTimeAuditoria = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

                Dim NodeCollection As XmlNodeList = XmlResult.SelectNodes("/raw_data")

                For Each Node In NodeCollection

                    ' CDate parses with the current culture. A missing attribute throws
                    ' NullReferenceException on Value, and an unparseable one throws
                    ' InvalidCastException; both are logged and the current time is kept.
                    Try
                        ''*************** Leitor de data .xml - OK ****************
                        DataRegistryXml = CDate(Node.Attributes.GetNamedItem("approx_time_utc").Value)
                        DataQuery = Format(DataRegistryXml, "yyyy-MM-dd HH:mm:ss")
                        DateTimeAuditoria = Format(DataRegistryXml, "yyyy-MM-dd HH:mm:ss")
                    Catch ex As Exception
                        _logger.TraceLog("TonerLabel_Reader:", "Error:" & ex.Message)
                    End Try

                Next

                ''*************************************************
                ''************ Separa os dados via XML  ***************
                ''*************************************************

                Dim SubNodeCollection As XmlNodeList = XmlResult.SelectNodes("/raw_data/platform_info/standard_platform")

                ' Each platform node resets its fields. A missing attribute makes GetNamedItem
                ' return Nothing and Value throw, so the matching Catch supplies the empty or zero
                ' default.
                For Each Node In SubNodeCollection

                    PartCode = "0855552"
                    ModelName = String.Empty
                    SerialNumber = String.Empty

                    Try
                        ModelName = Node.Attributes.GetNamedItem("model").Value
                    Catch
                        ModelName = String.Empty
                    End Try

                    Try
                        SerialNumber = Node.Attributes.GetNamedItem("serial").Value
                    Catch
                        SerialNumber = String.Empty
                    End Try

                    ' Gives CounterPb the color count first, so it still holds that value if the
                    ' mono attribute is missing below.
                    Try
                        CounterPb = CInt(Node.Attributes.GetNamedItem("paper_pages_color").Value)
                    Catch
                        CounterPb = 0
                    End Try

                    ' When both parse, CounterPb becomes their sum. Example: mono 1200 and color
                    ' 300 give CounterPb 1500, PagesPreto 1200 and PagesColor 300. If either
                    ' fails, both page values drop to 0 and CounterPb keeps what was set above.
                    Try
                        PagesPreto = CInt(Node.Attributes.GetNamedItem("paper_pages_mono").Value)
                        PagesColor = CInt(Node.Attributes.GetNamedItem("paper_pages_color").Value)
                        CounterPb = PagesPreto + PagesColor
                    Catch
                        PagesPreto = 0
                        PagesColor = 0
                    End Try

                    Try
                        TonerPreto = CInt(Node.Attributes.GetNamedItem("consumable_pct_k").Value)
                    Catch
                        TonerPreto = 0
                    End Try

                    Try
                        TonerCyan = CInt(Node.Attributes.GetNamedItem("consumable_pct_c").Value)
                    Catch
                        TonerCyan = 0
                    End Try

                    Try
                        TonerMagenta = CInt(Node.Attributes.GetNamedItem("consumable_pct_m").Value)
                    Catch
                        TonerMagenta = 0
                    End Try

                    Try
                        TonerYellow = CInt(Node.Attributes.GetNamedItem("consumable_pct_y").Value)
                    Catch
                        TonerYellow = 0
                    End Try

                    ' Cleared for each node, so the three lines below describe only this node when
                    ' WriteXmlDataUSB and SaveInventoryReport run. With the example above, the
                    ' lines carry 1500, 300 and 1200 in that order.
                    _reportLines.Clear()
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & DataQuery & ";" & SerialNumber & ";Copiadora (P&B);Contador_Total;" & CounterPb)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & DataQuery & ";" & SerialNumber & ";Copiadora (P&B);Contador_Colecao;" & PagesColor)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & DataQuery & ";" & SerialNumber & ";Copiadora (Color);Contador_Total;" & PagesPreto)

                    WriteXmlDataUSB(SerialNumber, PartCode, ModelName, DataQuery)

                    SaveInventoryReport(Parceiro, Cliente, DataQuery, PartCode, ModelName, SerialNumber, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ";Leitura via Arquivo;0", String.Empty, "OK", "OK")

                    ' A level is saved only when both the percentage and its counter are positive;
                    ' a missing attribute, which defaults to 0, therefore writes nothing. Black
                    ' uses CounterPb, while cyan, magenta and yellow use PagesPreto.
                    If (TonerPreto > 0) And (CounterPb > 0) Then
                        SaveSupplyLevel(Parceiro, Cliente, DateTimeAuditoria, ModelName, PartCode, SerialNumber, _dh.Toner, _dh.Color_Black, "17012223", CounterPb, String.Empty, TonerPreto)
                    End If

                    ' The operator is And, not AndAlso, so both sides are evaluated; with plain
                    ' integer comparisons this changes nothing.
                    If (TonerCyan > 0) And (PagesPreto > 0) Then
                        SaveSupplyLevel(Parceiro, Cliente, DateTimeAuditoria, ModelName, PartCode, SerialNumber, _dh.Toner, _dh.Color_Cyan, "17012173", PagesPreto, String.Empty, TonerCyan)
                    End If

                    If (TonerMagenta > 0) And (PagesPreto > 0) Then
                        SaveSupplyLevel(Parceiro, Cliente, DateTimeAuditoria, ModelName, PartCode, SerialNumber, _dh.Toner, _dh.Color_Magenta, "17012151", PagesPreto, String.Empty, TonerMagenta)
                    End If

                    If (TonerYellow > 0) And (PagesPreto > 0) Then
                        SaveSupplyLevel(Parceiro, Cliente, DateTimeAuditoria, ModelName, PartCode, SerialNumber, _dh.Toner, _dh.Color_Yellow, "17012118", PagesPreto, String.Empty, TonerYellow)
                    End If

                Next

                ' RenameFile takes a bare name, so the file stays in the same folder with its
                ' extension replaced by .old. This keeps it out of the next *.xml listing. A
                ' failed rename is ignored, so that file is read again on the next run.
                Try
                    My.Computer.FileSystem.RenameFile(FilesInDir.Item(Index), Path.GetFileNameWithoutExtension(FilesInDir.Item(Index)) & ".old")
                Catch
                End Try

            Next Index

            ''-------------------- Apaga arquivo xml ja convertido ----------------------------
            FilesInDirDelete = New ArrayList
            FilesInDirDelete.Clear()
            ' The listing includes .old files left by earlier runs whose encryption failed, so
            ' they are retried here.
            FilesInDirDelete.AddRange(Directory.GetFiles(FileDirectory, "*.old"))

            For IndexFilesInDirDelete = 0 To FilesInDirDelete.Count - 1

                Try
                    ' Encrypts the file into the Toshiba_MFP_OLD subfolder under an .xml name,
                    ' using a key from the resources. The delete runs only if encryption did not
                    ' throw, so the source is never lost without a copy.
                    FileCrypto.EncryptFile(FilesInDirDelete.Item(IndexFilesInDirDelete), FileDirectory & "\Toshiba_MFP_OLD\" & Path.GetFileNameWithoutExtension(FilesInDirDelete.Item(IndexFilesInDirDelete)) & ".xml", ResourceStrings.GetString(82544347))
                    My.Computer.FileSystem.DeleteFile(FilesInDirDelete.Item(IndexFilesInDirDelete))
                Catch ex As Exception
                    _logger.TraceLog("TonerLabel_Reader:", "Error:" & ex.Message)
                End Try

            Next IndexFilesInDirDelete

            FilesInDirMove = New ArrayList
            FilesInDirMove.Clear()
            ' Moves every .TRACK file in the folder to TrackITbackup under the application
            ' directory.
            FilesInDirMove.AddRange(Directory.GetFiles(FileDirectory, "*.TRACK"))

            For IndexFileInDirMove = 0 To FilesInDirMove.Count - 1

                Try
                    ' The name joins partner, client, loop index, the computer name without spaces
                    ' or underscores, and a timestamp. The index keeps names distinct when several
                    ' files are moved in the same second.
                    My.Computer.FileSystem.MoveFile(FilesInDirMove.Item(IndexFileInDirMove), My.Application.Info.DirectoryPath & "\TrackITbackup\Toshiba_" & Parceiro & "_" & Cliente & "_" & IndexFileInDirMove & "_" & My.Computer.Name.Replace(" ", String.Empty).Replace("_", String.Empty) & "_" & Format(DateTime.Now, "yyyyMMddhhmmss") & ".xml")
                Catch ex As Exception
                    _logger.TraceLog("TonerLabel_Reader:", "Error:" & ex.Message)
                End Try

            Next IndexFileInDirMove

        Catch ex As Exception
            _logger.TraceLog("TonerLabel_Reader:", "Error:" & ex.Message)
        End Try

        ' Sits outside the Try, so it runs after both success and logged failure; an exception it
        ' raises reaches the caller.
        Restart_PSV()

    End Sub

#End Region

End Class
