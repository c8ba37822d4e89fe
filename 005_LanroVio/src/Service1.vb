' Collects print-job CSV logs for a Windows service, enriches each log with device data kept as
' small XML records, and turns every job line into a billing call on MakeBillingFile. A timer
' drives the cycle. OnStart arms it, and each tick runs Exec, which rebuilds the folders, loads
' the configuration and then runs four stages in order: remove finished files, move new logs into
' Proc, process them, and zip the output. The config fields Parceiro, Cliente, Dominio and
' ServerAddress are set by Carregar_Config and read by the later stages, so every stage needs a
' successful load first. A LOCK file in Base marks the processing stretch of a cycle.
Imports System.Timers
Imports System.IO
Imports System.Threading

Public Class Service1
    Private Log As New Debug
    Private WriteFile As New MakeBillingFile
    ''' <summary>
    ''' Drives every cycle. Exec turns it off while a cycle runs and back on at the end, so the next
    ''' interval is counted from when the previous cycle finished.
    ''' </summary>
    Private Ciclo As New Timers.Timer
    ''' <summary>
    ''' Parceiro and Cliente come from the REVENDA and CLIENTE nodes of the main CONFIG.xml. They
    ''' are passed first to each billing call and also prefix every zip name built in Compacta.
    ''' </summary>
    Private Parceiro As String
    Private Cliente As String
    ''' <summary>
    ''' Read from the DOMINIO node of the second CONFIG.xml, inside the accounting folder.
    ''' </summary>
    Private Dominio As String
    ''' <summary>
    ''' Holds the first IPv4 address of this machine. It is "-" when the DNS lookup throws and an
    ''' empty string when no IPv4 address exists.
    ''' </summary>
    Private ServerAddress As String

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The first cycle starts 13579 ms after the service starts. Exec then switches the timer
        ' to an hourly interval.
        Ciclo.Interval = 13579

        ' Exec takes no parameters. VB's relaxed delegate conversion lets it handle Elapsed by
        ' dropping the sender and event arguments.
        AddHandler Ciclo.Elapsed, AddressOf Me.Exec
        Ciclo.Enabled = True
        Log.TraceLog("LanroVio", "Iniciando serviço")
    End Sub

    Protected Overrides Sub OnStop()
        ' Stops the timer before releasing it, so no further Elapsed events are started from this
        ' timer.
        Ciclo.Stop()
        Ciclo.Dispose()
        Log.TraceLog("LanroVio", "Encerrando serviço")
    End Sub

    ''' <summary>
    ''' The stage order matters. Old .ok files are deleted before new logs arrive, MoveFiles must
    ''' run before Processa_CSV because processing reads only the Proc folder, and Compacta runs
    ''' last to bundle what processing produced. When the config fails to load, no stage runs, but
    ''' the timer is still rearmed.
    ''' </summary>
    Sub Exec()
        Ciclo.Enabled = False
        ' Runs before the config is read, so the folders exist even in a cycle that skips
        ' processing.
        createFileSys()
        If Carregar_Config() = True Then
            Limpar_Arquivos_Lidos()
            MoveFiles()
            Processa_CSV()
            Compacta()
        End If
        ' 3600000 ms is one hour. Every cycle after the first therefore waits an hour after the
        ' previous one ends.
        Ciclo.Interval = 3600000
        Ciclo.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns True only if both XML files load and every node exists. A missing file or node
    ''' throws, either on Load or on InnerText of Nothing, and is caught here. Exec then skips the
    ''' stages. Any fields assigned before the failure keep their new values.
    ''' </summary>
    Function Carregar_Config() As Boolean
        Try
            Dim XML As New Xml.XmlDocument
            XML.Load(My.Application.Info.DirectoryPath & "\CONFIG.xml")
            Parceiro = XML.SelectSingleNode("INFO").SelectSingleNode("REVENDA").InnerText
            Cliente = XML.SelectSingleNode("INFO").SelectSingleNode("CLIENTE").InnerText
            ' Loading into the same XmlDocument replaces its content. The second file supplies
            ' only DOMINIO.
            XML.Load(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\CONFIG.xml")
            Dominio = XML.SelectSingleNode("INFO").SelectSingleNode("DOMINIO").InnerText
            ' Recomputed on every successful load, so an address change shows up on the next
            ' cycle.
            ServerAddress = GetServerIP()
            Return True
        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha ao carregar configurações. " & ex.Message)
            Return False
        End Try
    End Function

    Sub MoveFiles()
        Try
            ' Proc is created here as well because createFileSys builds subfolders only when the
            ' root accounting folder is missing.
            If Directory.Exists(My.Application.Info.DirectoryPath & _
                                  "\PJA\Brother Direct Accounting\PrinterLog\Proc").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\PrinterLog\Proc")
            End If

            'Declara arrays de lista para incluir arquivos

            Dim ImportData As New ArrayList()
            Dim Files As New ArrayList()

            ImportData.Clear()
            Files.Clear()

            'Carrega o array de lista com os arquivos da pasta do departamento TXT e CSV
            Files.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                  "\PJA\Brother Direct Accounting\PrinterLog", "*.txt"))

            ' Only the .csv files are moved. Processa_CSV works from these.
            ImportData.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                   "\PJA\Brother Direct Accounting\PrinterLog", "*.csv"))

            'Itera o array para processar linha a linha
            For i As Integer = 0 To ImportData.Count - 1
                Try
                    ' The destination name is the base name, a dot, a yyyyMMddHHmmss stamp, then
                    ' ".csv". For example, PRN01.csv becomes Proc\PRN01.<stamp>.csv. The stamp
                    ' keeps repeated drops of the same name apart. Processa_CSV later splits on
                    ' "." and keeps the first piece, which recovers "PRN01" as the lookup key. A
                    ' source name that itself contains a dot yields only the part before its first
                    ' dot.
                    My.Computer.FileSystem.MoveFile(ImportData(i), My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\PrinterLog\Proc\" & System.IO.Path.GetFileNameWithoutExtension(ImportData(i)) & "." & Format(Date.Now, "yyyyMMddHHmmss") & ".csv")
                Catch ex As Exception
                    ' A failed move is logged, and the loop goes on with the next file. The file
                    ' stays in PrinterLog and is tried again next cycle.
                    Log.TraceLog("LanroVio", "Falha ao mover o arquivo " & ImportData(i) & ". " & ex.Message)
                End Try
            Next

        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha geral MoveFiles(). " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Processes every .csv in Proc. For each file it looks up the device by the file's key,
    ''' refreshes the device record, bills each valid job line and renames the file to .ok. Lines
    ''' are parsed by position: 0 job number, 1 job type, 2 user, 3 device description, 4 date, 5
    ''' time, 6 printed pages, 7 colour pages. Errors on a single line skip only that line. An
    ''' unexpected error ends the whole run but still removes the lock.
    ''' </summary>
    Sub Processa_CSV()
        Try
            'Trava o processo
            Lock()
            Dim ImportData1 As New ArrayList()
            ImportData1.Clear()

            ' Every .csv still in Proc is read. This includes a file left from an earlier cycle
            ' whose lookup failed or whose rename failed, so such a file is processed again.
            ImportData1.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                    "\PJA\Brother Direct Accounting\PrinterLog\Proc", "*.csv"))
            Dim linhas As New ArrayList()
            linhas.Clear()
            For i As Integer = 0 To ImportData1.Count - 1
                Dim Breaker As String() = System.IO.Path.GetFileNameWithoutExtension(ImportData1(i)).Split(".")

                ' GetInfo returns five comma-joined fields: address, model, colour, serial, host.
                ' On failure it returns "ERRO" in all five positions, so these indexes stay valid
                ' either way.
                Dim Info() As String = GetInfo(Breaker(0)).Split(",")
                Dim Endereco As String = Info(0)
                Dim Modelo As String = Info(1)
                Dim Tipo As String = Info(2)
                Dim Serial As String = Info(3).Trim
                Dim Host As String = Info(4).Trim

                ' The device record in Base is rewritten only when the lookup gave a usable
                ' serial.
                If Not Serial = "ERRO" And Not Serial = "-" Then
                    ' Rewrites Base\<Serial>.xml. A device found through the HOST scan in GetInfo
                    ' therefore gets a record named by its serial, and LEITURA is stamped with the
                    ' current time. Tipo is passed as the colour value read from the device
                    ' record.
                    AtualizarXML(Modelo, Serial, Host, Endereco, Tipo, Format(Date.Now, "yyyy-MM-dd HH:mm:ss"))
                End If

                ' A file whose lookup failed is not read or renamed, so it stays as .csv and is
                ' retried on every cycle.
                If Not Info(0).Equals("ERRO") Then
                    'Apaga os dados do arraylist linhas ao iniciar um outro arquivo
                    linhas.Clear()
                    'Carrega a variavel linhas com as linhas do arquivo de logs
                    Dim Cultura As New System.Globalization.CultureInfo("pt-BR")
                    ' The log is decoded with the ANSI code page of the pt-BR culture, not UTF-8.
                    Dim sr As System.IO.StreamReader = New System.IO.StreamReader(ImportData1(i).ToString, System.Text.Encoding.GetEncoding(Cultura.TextInfo.ANSICodePage))
                    While sr.EndOfStream = False
                        linhas.Add(sr.ReadLine)
                    End While
                    sr.Close()
                    sr.Dispose()

                    Dim JobNumber As Integer
                    Dim DeviceDescription As String = String.Empty
                    Dim User As String = String.Empty
                    Dim Jobdate As String = String.Empty
                    Dim DateTimeTemp As Date
                    Dim Stype As String = String.Empty
                    Dim PrintedPages As Integer
                    Dim ColorPages As Integer
                    Dim MonoPages As Integer
                    Dim Arq As String = System.IO.Path.GetFileName(ImportData1(i))
                    For j As Integer = 0 To linhas.Count - 1
                        ' The split is on plain commas, so a quoted field that contains a comma
                        ' shifts every later column.
                        Dim Qbr As String() = linhas(j).ToString.Split(",")
                        Try
                            ' Implicit String-to-Integer conversion. A non-numeric value throws,
                            ' and the outer catch skips the whole line.
                            JobNumber = Qbr(0)
                            Stype = GetTipo(Qbr(1))
                            ' Quotes are stripped. When no user remains, the raw job type text
                            ' from column 1, such as "Copy", is used instead.
                            User = Qbr(2).Trim.Replace("""", "")
                            If User.Equals("") Then
                                User = Qbr(1).Trim
                            End If
                            DeviceDescription = Qbr(3).Trim.Replace("""", "")
                            If DeviceDescription.Equals("-") Then
                                DeviceDescription = "Desconhecido"
                            End If

                            Dim CanContinue As Boolean = False

                            Try
                                ' The first attempt joins date and time and relies on VB's
                                ' implicit String-to-Date conversion, which follows the current
                                ' culture.
                                Jobdate = Qbr(4).Trim & " " & Qbr(5).Trim
                                DateTimeTemp = Jobdate
                                Jobdate = Format(DateTimeTemp, "yyyy-MM-dd HH:mm:ss")
                                CanContinue = True
                            Catch ex As Exception
                                Log.TraceLog("LanroVio", "Falha ao ler a linha " & j & " do arquivo " & Arq)
                                Log.TraceLog("LanroVio", "Conversão para data do valor " & Qbr(4).Trim & " " & Qbr(5).Trim)
                                Log.TraceLog("LanroVio", ex.Message)
                                Log.TraceLog("LanroVio", "Aplicando conversão DOC para a data")
                                Try
                                    ' The fallback reads column 4 as day/month/year and rebuilds
                                    ' it as year-month-day before converting again. A value in
                                    ' dd/MM/yyyy form becomes yyyy-MM-dd.
                                    Dim dataSplit As String() = Qbr(4).Trim.Split("/")
                                    Jobdate = dataSplit(2).Trim & "-" & dataSplit(1).Trim & "-" & dataSplit(0).Trim & " " & Qbr(5).Trim
                                    Log.TraceLog("LanroVio", "Data conversão DOC: " & Jobdate)
                                    DateTimeTemp = Jobdate
                                    Jobdate = Format(DateTimeTemp, "yyyy-MM-dd HH:mm:ss")
                                    Log.TraceLog("LanroVio", "Data após conversão DOC: " & Jobdate)
                                    CanContinue = True
                                Catch ex2 As Exception
                                    Log.TraceLog("LanroVio", "Mesmo usando conversão DOC para datas, houve falha no processo.")
                                    Log.TraceLog("LanroVio", ex2.Message)
                                    Log.TraceLog("LanroVio", linhas(j).ToString)
                                    Log.TraceLog("LanroVio", "A linha acima foi ignorada")
                                    ' With CanContinue False, the line produces no billing call.
                                    CanContinue = False
                                End Try
                            End Try

                            If CanContinue.Equals(True) Then
                                Try
                                    ' A bad printed-page count jumps to the catch below and drops
                                    ' the line. A bad colour count only sets ColorPages to 0.
                                    PrintedPages = Qbr(6).Trim
                                    Try
                                        ColorPages = Qbr(7).Trim
                                    Catch ex As Exception
                                        Log.TraceLog("LanroVio", "Falha na coversão ColorPages da linha " & j & " do arquivo " & Arq)
                                        Log.TraceLog("LanroVio", ex.Message)
                                        Log.TraceLog("LanroVio", linhas(j).ToString)
                                        Log.TraceLog("LanroVio", "Provavelmente não possui o campo color por ser impressora mono")
                                        ColorPages = 0
                                    End Try

                                    ' Lines with zero or negative printed pages are read but not
                                    ' billed.
                                    If PrintedPages > 0 Then

                                        If ColorPages > 0 Then
                                            ' Example: 10 printed, 3 colour gives 7 mono. Tipo is
                                            ' reused as the colour flag passed on: "s" when any
                                            ' colour page exists, "n" otherwise.
                                            MonoPages = PrintedPages - ColorPages
                                            Tipo = "s"
                                        Else
                                            MonoPages = PrintedPages
                                            Tipo = "n"
                                        End If

                                        ' PrintedPages is passed twice, and several positions get
                                        ' fixed values ("-", 0, 1, "BDA", 2). The argument order
                                        ' must match the parameter order of CreateBillingFiles
                                        ' exactly.
                                        WriteFile.CreateBillingFiles(Parceiro, Cliente, "BDA", 2, My.Computer.Name, ServerAddress, My.Computer.Info.OSFullName, "-", DeviceDescription, Dominio, Stype, _
                                                                        JobNumber, User, ColorPages, MonoPages, PrintedPages, PrintedPages, 1, "-", 0, Tipo, 1, Jobdate, "-", "-", "-", Modelo, Serial, Endereco, 0)
                                    End If

                                Catch ex As Exception
                                    Log.TraceLog("LanroVio", "Falha ao ler a linha " & j & " do arquivo " & Arq)
                                    Log.TraceLog("LanroVio", "Falha ao ler PrintedPages")
                                    Log.TraceLog("LanroVio", "Valor da Linha: " & linhas(j))
                                    Log.TraceLog("LanroVio", ex.Message)
                                    Log.TraceLog("LanroVio", "Esta linha será desconsiderada...")
                                End Try
                            End If
                        Catch ex As Exception
                            Log.TraceLog("LanroVio", "Falha ao ler a linha " & j & " do arquivo " & Arq)
                            Log.TraceLog("LanroVio", "Valor da Linha: " & linhas(j))
                            Log.TraceLog("LanroVio", ex.Message)
                        End Try
                        ' Logs "Proxima linha..." after each line and "Final do arquivo." after
                        ' the last one.
                        If Not j >= linhas.Count - 1 Then
                            Log.TraceLog("LanroVio", "Proxima linha...")
                        Else
                            Log.TraceLog("LanroVio", "Final do arquivo.")
                            Log.TraceLog("LanroVio", "")
                        End If
                    Next j
                    Try
                        ' RenameFile takes only the new name, so the file stays in Proc as
                        ' <name>.<stamp>.ok. It no longer matches *.csv, and Limpar_Arquivos_Lidos
                        ' deletes it on the next cycle. If the rename fails, the file keeps its
                        ' .csv extension and its lines are billed again next cycle.
                        My.Computer.FileSystem.RenameFile(ImportData1(i).ToString, System.IO.Path.GetFileNameWithoutExtension(ImportData1(i)) & ".ok")
                    Catch ex As Exception
                        Log.TraceLog("LanroVio", "Falha ao renomear arquivos CSV. " & ex.Message & " - " & ex.StackTrace)
                    End Try
                End If
            Next i

            'Destrava o processo
            Unlock()

        Catch ex As Exception
            'Destrava o processo
            Unlock()
            ' Reached for errors outside the per-line handlers, such as a missing Proc folder or
            ' an unreadable file. The remaining files wait for the next cycle.
            Log.TraceLog("LanroVio", "Falha ao processsar arquivos CSV. " & ex.Message & " - " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as Processa_CSV for .txt files in Proc, with three differences. Tabs
    ''' count as separators, the first line is skipped as a header, and the lookup key is the file
    ''' name plus ".xml". A line with a bad date is dropped without a fallback conversion.
    ''' </summary>
    Sub Processa_TXT()
        Try
            'Trava o processo
            Lock()

            Dim ImportData1 As New ArrayList()
            ImportData1.Clear()

            ImportData1.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                    "\PJA\Brother Direct Accounting\PrinterLog\Proc", "*.txt"))
            Dim linhas As New ArrayList()
            linhas.Clear()
            For i As Integer = 0 To ImportData1.Count - 1
                Dim ArquivoSemExtensao As String = System.IO.Path.GetFileNameWithoutExtension(ImportData1(i))
                ' Only four fields are read here. The host in position 4 is not used, and the
                ' device record is not refreshed.
                Dim Info() As String = GetInfo(ArquivoSemExtensao & ".xml").Split(",")
                Dim Endereco As String = Info(0)
                Dim Modelo As String = Info(1)
                Dim Tipo As String = Info(2)
                Dim Serial As String = Info(3).Trim
                If Not Info(0).Equals("ERRO") Then
                    'Apaga os dados do arraylist linhas ao iniciar um outro arquivo
                    linhas.Clear()
                    'Carrega a variavel linhas com as linhas do arquivo de logs
                    Dim Cultura As New System.Globalization.CultureInfo("pt-BR")
                    Dim sr As System.IO.StreamReader = New System.IO.StreamReader(ImportData1(i).ToString, System.Text.Encoding.GetEncoding(Cultura.TextInfo.ANSICodePage))
                    While sr.EndOfStream = False
                        linhas.Add(sr.ReadLine)
                    End While
                    sr.Close()
                    sr.Dispose()

                    Dim JobNumber As Integer
                    Dim DeviceDescription As String = String.Empty
                    Dim User As String = String.Empty
                    Dim Jobdate As String = String.Empty
                    Dim Stype As String = String.Empty
                    Dim PrintedPages As Integer
                    Dim ColorPages As Integer
                    Dim MonoPages As Integer
                    ' Starting at 1 skips the header line. A file with only a header produces no
                    ' billing calls but is still renamed.
                    For j As Integer = 1 To linhas.Count - 1
                        Try
                            Log.TraceLog("LanroVio", linhas(j).ToString.Replace(vbTab, ","))
                            ' Tabs are turned into commas first, so both tab- and comma-separated
                            ' lines split into the same columns.
                            Dim Qbr As String() = linhas(j).ToString.Replace(vbTab, ",").Split(",")
                            JobNumber = Qbr(0)
                            Stype = GetTipo(Qbr(1))
                            User = Qbr(2).Replace("""", "")
                            DeviceDescription = Qbr(3).Replace("""", "")
                            ' A date the implicit conversion cannot parse throws, and the catch
                            ' below drops the line.
                            Dim DateTimeTemp As Date = Qbr(4) & " " & Qbr(5)
                            Jobdate = Format(DateTimeTemp, "yyyy-MM-dd HH:mm:ss")
                            Try
                                ' An unparseable printed count becomes 0, so the line is not
                                ' billed. An unparseable colour count becomes 0 and the line is
                                ' billed as all mono.
                                PrintedPages = Qbr(6)
                            Catch ex As Exception
                                PrintedPages = 0
                            End Try
                            Try
                                ColorPages = Qbr(7)
                            Catch ex As Exception
                                ColorPages = 0
                            End Try
                            If PrintedPages > 0 Then
                                ' Mono is computed before the colour check. With ColorPages 0,
                                ' this gives the same result as the CSV branch.
                                MonoPages = PrintedPages - ColorPages
                                If ColorPages > 0 Then
                                    Tipo = "s"
                                Else
                                    Tipo = "n"
                                End If
                                WriteFile.CreateBillingFiles(Parceiro, Cliente, "BDA", 2, My.Computer.Name, ServerAddress, My.Computer.Info.OSFullName, "-", DeviceDescription, Dominio, Stype, JobNumber, User, ColorPages, MonoPages, PrintedPages, PrintedPages, 1, "-", 0, Tipo, 1, Jobdate, "-", "-", "-", Modelo, Serial, Endereco, 0)
                            End If
                        Catch ex As Exception
                            Log.TraceLog("LanroVio", "Falha ao ler linha. " & ex.Message & " - " & ex.StackTrace)
                        End Try
                    Next j
                    Try
                        ' Renamed to .ok so the file is not read again and is deleted on the next
                        ' cycle.
                        My.Computer.FileSystem.RenameFile(ImportData1(i).ToString, System.IO.Path.GetFileNameWithoutExtension(ImportData1(i)) & ".ok")
                    Catch ex As Exception
                        Log.TraceLog("LanroVio", "Falha ao renomear arquivos TXT. " & ex.Message & " - " & ex.StackTrace)
                    End Try
                End If
            Next i

            'Destrava o processo
            Unlock()

        Catch ex As Exception
            'Destrava o processo
            Unlock()
            Log.TraceLog("LanroVio", "Falha ao processsar arquivos TXT. " & ex.Message & " - " & ex.StackTrace)
        End Try
    End Sub

    Public Function GetInfo(ByVal DeviceSerial As String) As String
        Log.TraceLog("LanroVio", "Buscando Informaçoes para " & DeviceSerial)
        Try
            Dim XML As New Xml.XmlDocument
            Dim Endereco As String = "0.0.0.0"
            Dim Modelo As String = "Brother"
            Dim Tipo As String = "n"
            Dim Serial As String = "-"
            Dim Host As String = ""
            ' A direct hit reads all five nodes. A missing node throws and produces the all-"ERRO"
            ' result.
            If File.Exists(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\" & DeviceSerial & ".xml").Equals(True) Then
                XML.Load(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\" & DeviceSerial & ".xml")
                Endereco = XML.SelectSingleNode("INFO").SelectSingleNode("ENDERECO").InnerText
                Modelo = XML.SelectSingleNode("INFO").SelectSingleNode("MODELO").InnerText
                Tipo = XML.SelectSingleNode("INFO").SelectSingleNode("COR").InnerText
                Serial = XML.SelectSingleNode("INFO").SelectSingleNode("SERIAL").InnerText
                Host = XML.SelectSingleNode("INFO").SelectSingleNode("HOST").InnerText
            Else
                Dim Ips As New ArrayList
                Ips.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                "\PJA\Brother Direct Accounting\Base", "*.xml"))

                ' Stops at the first file whose HOST matches, in the order Directory.GetFiles
                ' returns the files. A file that fails to load or lacks nodes is logged and
                ' skipped, and the scan continues.
                For i As Integer = 0 To Ips.Count - 1
                    Try
                        XML.Load(Ips(i))
                        If XML.SelectSingleNode("INFO").SelectSingleNode("HOST").InnerText.Equals(DeviceSerial) Then
                            Endereco = XML.SelectSingleNode("INFO").SelectSingleNode("ENDERECO").InnerText
                            Modelo = XML.SelectSingleNode("INFO").SelectSingleNode("MODELO").InnerText
                            Tipo = XML.SelectSingleNode("INFO").SelectSingleNode("COR").InnerText
                            Serial = XML.SelectSingleNode("INFO").SelectSingleNode("SERIAL").InnerText
                            Host = XML.SelectSingleNode("INFO").SelectSingleNode("HOST").InnerText
                            Exit For
                        End If

                    Catch ex As Exception
                        Log.TraceLog("LanroVio", "Falha ao ler " & Ips(i) & " em busca de endereço para atrelar. " & ex.Message)
                    End Try
                Next
            End If
            ' Joined with commas in a fixed order that Processa_CSV and Processa_TXT read back by
            ' index.
            Return Endereco & "," & Modelo & "," & Tipo & "," & Serial & "," & Host
        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha ao procurar por endereço IP na base" & ex.Message)
            Return "ERRO,ERRO,ERRO,ERRO,ERRO"
        End Try
    End Function

    ''' <summary>
    ''' Maps the raw job-type text to a category. "Print(Network)", "Print(USB)" and "USB Direct"
    ''' map to "print", and "Copy" maps to "copy". Any other text, including an empty field, falls
    ''' through to "desconhecido".
    ''' </summary>
    Public Function GetTipo(ByVal Tipo As String) As String

        Dim Retorno As String = "desconhecido"

        Select Case Tipo

            Case "Print(Network)"

                Return "print"

            Case "Print(USB)"

                Return "print"

            Case "Copy"

                Return "copy"

            Case "USB Direct"

                Return "print"

            Case Else

                Exit Select

        End Select

        Return Retorno

    End Function

    ''' <summary>
    ''' Creates an empty LOCK file in Base and pauses 2.5 s. When LOCK already exists, the method
    ''' returns at once without creating the file or waiting, and the caller carries on. A failure
    ''' to create the file is only logged.
    ''' </summary>
    Public Sub Lock()
        'Cria um arquivo do tipo .Lock identifica se já há uma instância do processo em execução
        If File.Exists(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\LOCK").Equals(False) Then
            Try
                Dim fs As FileStream
                fs = File.Create(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\LOCK")
                fs.Close()
                fs.Dispose()
                Thread.Sleep(2500)
            Catch ex As Exception
                Log.TraceLog("LanroVio", "Falha ao criar arquivo de bloqueio. " & ex.Message & " - " & ex.StackTrace)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes LOCK if present. The processing methods call it on both their normal and error
    ''' paths, so the file does not outlive a run that reached those paths.
    ''' </summary>
    Public Sub Unlock()

        'Se o arquivo .Lock existir irá ser excluído para liberar novamente o processo
        If File.Exists(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\LOCK").Equals(True) Then

            Try

                File.Delete(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\LOCK")

            Catch ex As Exception
                Log.TraceLog("LanroVio", "Falha ao excluir arquivo de bloqueio. " & ex.Message & " - " & ex.StackTrace)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Deletes the .ok files that processing left in Proc. It runs at the start of a cycle, so
    ''' finished logs survive one hour before removal. One try block covers the whole loop, so a
    ''' failure on one file leaves the remaining .ok files for the next cycle.
    ''' </summary>
    Sub Limpar_Arquivos_Lidos()
        'Deleta os arquivos já lidos (.OK) para que não seja feita uma nova leitura dos registros
        Try

            If Directory.Exists(My.Application.Info.DirectoryPath & _
                                "\PJA\Brother Direct Accounting\PrinterLog\Proc").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\PrinterLog\Proc")
            End If

            Dim ArquivosProcessados As New ArrayList()
            ArquivosProcessados.Clear()

            ArquivosProcessados.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & _
                                                           "\PJA\Brother Direct Accounting\PrinterLog\Proc\", "*.ok"))
            ' Resetting the attributes to 0 clears read-only and similar flags, which would
            ' otherwise make the delete fail.
            For I As Integer = 0 To ArquivosProcessados.Count - 1

                'Remove os atributos de somente leitura do arquivo

                File.SetAttributes(ArquivosProcessados(I), CType(0, FileAttributes))

                'Exclui o arquivo

                My.Computer.FileSystem.DeleteFile(ArquivosProcessados(I))

            Next

        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha ao limpar arquivos já lidos. " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Checks only the root accounting folder. When the root already exists, nothing here runs.
    ''' This is why MoveFiles and Limpar_Arquivos_Lidos create Proc themselves.
    ''' </summary>
    Sub createFileSys()
        'Cria os Filesystems necessários
        Try
            If Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting").Equals(False) Then
                ' CreateDirectory also creates any missing parent folders, so PrinterLog is
                ' created along with Proc.
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\PrinterLog\Proc")
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\PrintJobs")
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base")
            End If
        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha ao criar FileSys. " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The local ServerAddress shadows the field. The caller stores the returned value in the
    ''' field.
    ''' </summary>
    Function GetServerIP() As String
        Dim ServerAddress As String = ""
        Try

            ' Resolves this machine's own host name and keeps the first address whose family is
            ' IPv4, skipping IPv6 entries.
            Dim IpList = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList

            For Each Ip As System.Net.IPAddress In IpList

                If Ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    ServerAddress = Ip.ToString

                    Exit For

                End If

            Next

        Catch ex As Exception

            ServerAddress = "-"

        End Try

        Return ServerAddress

    End Function

    ''' <summary>
    ''' Works in passes over the PJA_BDA_* files in PJA\PrintJobs, which is a different folder from
    ''' the PrintJobs folder under the accounting path. Each pass zips up to 100 files, deletes
    ''' them, and moves the zip to Envio. For example, 250 files give three zips holding 100, 100
    ''' and 50 files. The count in each zip name is the number of files found at the start of that
    ''' pass, so the three names end in -250, -150 and -50.
    ''' </summary>
    Sub Compacta()

        Log.TraceLog("LanroVio", "Iniciando compactação de logs de bilhetagem...")

        Try

            ' The loop ends only because each pass deletes the files it zipped. The zip itself is
            ' moved out of PrintJobs before the next check.
            While Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_BDA_*").Count > 0

                Thread.Sleep(100)

                Dim Arquivos As New ArrayList()

                Dim Zipados As New ArrayList()

                Dim Qtde As Integer = 0

                Arquivos.Clear()

                Zipados.Clear()

                Arquivos.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_BDA_*"))

                'Variável com o caminho de destino conforme o padrão de nomenclatura

                Dim PathCompactar As String = My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & _
                                              (Parceiro & "_" & Cliente & "_PJA-BDA_" & _
                                              Format(Date.Now, "yyyyMMdd-HHmmssfff") & "-" & _
                                              Arquivos.Count & ".zip").ToUpper

                ' Uses the Ionic.Zip library. The archive is written to PathCompactar only when
                ' Save runs.
                Dim zip As New Ionic.Zip.ZipFile(PathCompactar)

                'Conta a quantidade de arquivos

                For Qtde = 0 To Arquivos.Count - 1

                    'Se o número de arquivos a compactar for menor que 100

                    If Qtde < 100 Then

                        'Popula o array a ser limpo

                        Zipados.Add(Arquivos(Qtde))

                        'Traz a informação do arquivo que está sendo adicionado

                        Dim sonde As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(Arquivos(Qtde))

                        'Adiciona o arquivo ao pacote zip

                        If sonde.Length > 0 Then

                            ' An empty path in the archive puts the file at the zip root without
                            ' its folders. Zero-length files are not added, but they are still
                            ' listed in Zipados and deleted.
                            zip.AddFile(Arquivos(Qtde), "")

                        End If

                    Else

                        ' Stops at index 100, which caps each zip at 100 files. The rest wait for
                        ' the next pass.
                        Exit For

                    End If

                Next

                'Salva o arquivo Zip

                zip.Save()

                ' Deletion happens only after Save succeeds. If Save throws, the outer catch ends
                ' compaction and the files stay for the next cycle.
                For k As Integer = 0 To Zipados.Count - 1

                    File.Delete(Zipados(k))

                Next

                ' Envio sits directly under the application folder, outside PJA.
                If Directory.Exists(My.Application.Info.DirectoryPath & "\Envio").Equals(False) Then

                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Envio")

                End If

                ' The zip is built inside PrintJobs and moved to Envio only after its source files
                ' are deleted.
                Log.TraceLog("LanroVio", "Movendo o arquivo " & PathCompactar.ToUpper & " para a pasta de Envio")

                'Joga para a pasta de envio

                File.Move(PathCompactar, My.Application.Info.DirectoryPath & "\Envio\" & System.IO.Path.GetFileName(PathCompactar))

            End While

            ' Reached only after the loop finds no PJA_BDA_* files left.
            Log.TraceLog("LanroVio", "Compactação de logs de bilhetagem finalizada!")

        Catch ex As Exception

            Log.TraceLog("LanroVio", "Falha na compactação!" & Chr(13) & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Overwrites Base\&lt;Serial&gt;.xml with an INFO element holding the nodes GetInfo reads,
    ''' plus LEITURA with the time of the last read. Passing Nothing as the encoding makes
    ''' XmlTextWriter write UTF-8. The serial becomes part of the file name, so the next direct
    ''' lookup by that serial finds this file.
    ''' </summary>
    Sub AtualizarXML(ByVal Modelo As String, ByVal Serial As String, ByVal Host As String, ByVal Endereco As String, ByVal Cor As String, ByVal Leitura As String)

        Try
            Dim writer As Xml.XmlTextWriter = New Xml.XmlTextWriter(My.Application.Info.DirectoryPath & "\PJA\Brother Direct Accounting\Base\" & Serial & ".xml", Nothing)
            writer.WriteStartDocument()
            ' Setting Formatting after WriteStartDocument still indents every element written
            ' after this point.
            writer.Formatting = Xml.Formatting.Indented
            writer.WriteStartElement("INFO")
            writer.WriteElementString("MODELO", Modelo)
            writer.WriteElementString("SERIAL", Serial)
            writer.WriteElementString("HOST", Host)
            writer.WriteElementString("ENDERECO", Endereco)
            writer.WriteElementString("COR", Cor)
            writer.WriteElementString("LEITURA", Leitura)
            writer.WriteEndElement()
            writer.Close()
        Catch ex As Exception
            Log.TraceLog("LanroVio", "Falha ao atualizar arquivos XML de base. " & ex.Message & " - " & ex.StackTrace)
        End Try

    End Sub
End Class
