Imports System.ServiceProcess
Imports System.Threading
Imports System.Timers
Imports System.IO
Imports System.Xml

Partial Public Class ObveNex
    Inherits System.ServiceProcess.ServiceBase

    Dim Ciclo_Monitor As New System.Timers.Timer
    Dim Ciclo_Zip As New System.Timers.Timer
    Dim Trace As New Debug
    Dim UltimoEnvio As Date
    Dim Parceiro As String = String.Empty
    Dim Cliente As String = String.Empty
    Dim DominioPja As String = String.Empty

#Region "Start/Stop do serviço"
    ''' <summary>
    ''' Inicia a execução do serviço (03/08/2014)
    ''' </summary>
    ''' <param name="args">Parâmetros iniciais do serviço</param>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Compaction at startup runs only when the config loads, because the zip name is built
        ' from Parceiro and Cliente.
        Trace.TraceLog("SamsungDirectAccounting", "Iniciando serviço...")

        ' Carrega configurações
        If Config().Equals(True) Then
            ' Executa rotina de compactação na inicialização
            Compacta()
        End If

        ' Cria os timers
        Trace.TraceLog("SamsungDirectAccounting", "Iniciando timers...")
        ' 60000 ms is one minute between the end of one cycle and the start of the next.
        Ciclo_Monitor.Interval = 60000                           '1 minuto
        ' The handler takes no arguments. VB relaxed delegate conversion lets it handle Elapsed
        ' anyway.
        AddHandler Ciclo_Monitor.Elapsed, AddressOf Carregar_Bilhetagem
        Ciclo_Monitor.Enabled = True

        Trace.TraceLog("SamsungDirectAccounting", "Serviço iniciado.")
    End Sub

    ''' <summary>
    ''' Finaliza a execução do serviço (03/08/2014)
    ''' </summary>
    Protected Overrides Sub OnStop()
        Trace.TraceLog("SamsungDirectAccounting", "Finalizando serviço...")
        ' Stopping the timer does not wait for a cycle that is already running.
        Ciclo_Monitor.Stop()
        Ciclo_Monitor.Dispose()
        Trace.TraceLog("SamsungDirectAccounting", "Serviço finalizado.")
    End Sub

    ''' <summary>
    ''' Coleta os dados de bilhetagem do diretório [PJA\Samsung Direct Accounting\AuditorLog]
    ''' (03/08/2014)
    ''' </summary>
    Sub Carregar_Bilhetagem()

        ' Para o timer para iniciar processamento
        Ciclo_Monitor.Enabled = False

        ' The timer is off while this routine runs and is turned back on at the end, so cycles
        ' never overlap. The next cycle starts one minute after this one finishes, and each model
        ' handler adds at least a 5 second wait.
        Trace.TraceLog("SamsungDirectAccounting", "Iniciando coleta de logs de bilhetagem...")

        ' Carrega configurações
        If Config().Equals(True) Then

            ' Programa rotina de compactação de logs de bilhetagem
            If DateDiff(DateInterval.Minute, UltimoEnvio, DateTime.Now) > 59 Then
                ' Compaction runs at most about once an hour, counted from the last Compacta call.
                ' If the startup config load failed, UltimoEnvio is still Date.MinValue, so the
                ' first cycle that loads the config compacts at once.
                Compacta()
            End If

            ' Verifica se o diretório de bilhetagem existe e cria caso não
            Try
                If Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\AuditorLog").Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\AuditorLog")
                End If
            Catch ex As Exception
                ' When creation fails, the listing below also fails and is logged separately.
                Trace.TraceLog("SamsungDirectAccounting", "Falha ao criar diretório AuditorLog. " & ex.Message)
            End Try

            ' Tenta coletar lista de arquivos de impressão
            Try
                ' Cria o objeto que receberá os nomes dos novos arquivos
                Dim arquivos As New ArrayList
                Dim count As Integer
                ' Limpa o objeto
                arquivos.Clear()
                ' Carrega arquivos do diretório na lista
                arquivos.AddRange(Directory.GetDirectories(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\AuditorLog"))
                ' Faz o loop nos arquivos capturados
                For count = 0 To arquivos.Count - 1

                    ' Tenta ler os arquivos do diretório
                    Try

                        ' Log de atividade
                        Trace.TraceLog("SamsungDirectAccounting", "Lendo diretório " & arquivos(count))
                        ' Inicializa variáveis de informações do equipamento
                        Dim Modelo As String = String.Empty
                        Dim Serial As String = String.Empty
                        Dim Endereco As String = String.Empty

                        ' Inicializa documento XML
                        Try
                            ' Cria documento XML
                            Dim x_Arquivo As New Xml.XmlDocument
                            ' Carrega o arquivo
                            x_Arquivo.Load(arquivos(count) & "\DeviceInfo.xml")
                            ' Carrega informações do equipamento
                            Modelo = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("MODELO").InnerText
                            ' The subfolder listed in AuditorLog is passed on only by this Serial
                            ' value, and the handler reads AuditorLog\<Serial>. The folder name
                            ' must therefore match the SERIAL node. A missing node makes
                            ' SelectSingleNode return Nothing and the access throws.
                            Serial = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("SERIAL").InnerText
                            Endereco = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("ENDERECO").InnerText

                            Trace.TraceLog("SamsungDirectAccounting", "DeviceInfo: Modelo=" & Modelo & " Serial=" & Serial & " Endereco=" & Endereco)

                            ' Lista de impressoras
                            Select Case Modelo

                                ' This is an exact, case-sensitive match on MODELO. Folders of any
                                ' other model are left untouched.
                                Case "Samsung M4080FX"
                                    ' Executa o método de tratamento do modelo
                                    M4080FX(Modelo, Serial, Endereco, DominioPja)

                            End Select

                        Catch ex As Exception
                            ' The device is skipped for this cycle and its csv files stay in
                            ' place.
                            Trace.TraceLog("SamsungDirectAccounting", "Falha ao ler DeviceInfo.xml - " & ex.Message)
                        End Try
                    Catch ex As Exception
                        Trace.TraceLog("SamsungDirectAccounting", "Falha ao ler diretório " & arquivos(count) & " - " & ex.Message)
                    End Try
                Next
            Catch ex As Exception
                Trace.TraceLog("SamsungDirectAccounting", "Falha ao carregar diretórios em AuditorLog. " & ex.Message)
            End Try
        End If

        Trace.TraceLog("SamsungDirectAccounting", "Finalizado coleta de logs de bilhetagem.")

        ' Reativa o timer para uma nova execução
        Ciclo_Monitor.Enabled = True

    End Sub
#End Region

#Region "Rotinas do Sistema Stamp Docs PJA"
    ''' <summary>
    ''' Carrega as configurações de instalação
    ''' (03/08/2014)
    ''' </summary>
    Function Config() As Boolean
        ' The config is read again on every cycle, so edits take effect without restarting the
        ' service.
        Trace.TraceLog("SamsungDirectAccounting", "Carregando configurações...")
        Try
            ' Define a lista de dados do Samsung Direct Accounting
            Dim x_Arquivo As New Xml.XmlDocument
            ' Carrega o arquivo de Configuração
            x_Arquivo.Load(My.Application.Info.DirectoryPath & "\CONFIG.xml")
            Parceiro = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("REVENDA").InnerText
            Cliente = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("CLIENTE").InnerText

            ' The same XmlDocument is reused. Load replaces the root CONFIG.xml content with the
            ' job domain file.
            x_Arquivo.Load(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\CONFIG.xml")
            DominioPja = x_Arquivo.SelectSingleNode("INFO").SelectSingleNode("JOBDOMAIN").InnerText

            Trace.TraceLog("SamsungDirectAccounting", "Configurações carregadas com sucesso!")
            Return (True)
        Catch ex As Exception
            ' Fields read before the failure keep their new values. The caller then skips
            ' collection and compaction for this cycle.
            Trace.TraceLog("SamsungDirectAccounting", "Falha ao carregar configurações. " & ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Compacta os arquivos de bilhetagem
    ''' (03/08/2014)
    ''' </summary>
    Sub Compacta()
        Trace.TraceLog("SamsungDirectAccounting", "Iniciando compactação de logs de bilhetagem...")
        Try
            ' Verifica se o diretório de bilhetagem existe e cria caso não
            If Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\PrintJobs").Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\PrintJobs")
            End If

            'Verifica se há arquivos para realizar o zip
            Do While Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_SDA_*").Count > 0

                'Espera um segundo para realizar o processo de zip
                Thread.Sleep(1000)

                ' Insere nome dos arquivos, paginas e cópias a serem compactados
                Dim arquivos As New ArrayList
                Dim arquivosZip As New ArrayList
                Dim count As Integer = 0
                ' Limpa o objeto
                arquivos.Clear()
                arquivosZip.Clear()

                ' Carrega arquivos do diretório na lista
                arquivos.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_SDA_*"))

                ' Cria arquivo zip
                Dim x_NameFileZip As String = My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & (Parceiro & "_" & Cliente & "_PJA-SDA_" & Format(DateTime.Now, "yyyyMMdd-HHmmssfff") & "-" & arquivos.Count & ".zip").ToUpper
                ' The count in the name is every pending file, not the number zipped. With 250
                ' pending, the zips are named ...-250, ...-150 and ...-50, holding 100, 100 and 50
                ' files. The millisecond timestamp keeps consecutive passes from sharing a name.
                Dim x_Zip As New Ionic.Zip.ZipFile(x_NameFileZip)

                ' Faz o loop nos arquivos capturados
                For count = 0 To arquivos.Count - 1

                    ' Each zip takes at most 100 files (indices 0 to 99). The outer loop repeats
                    ' until no SDA_* file is left.
                    If count < 100 Then
                        arquivosZip.Add(arquivos(count))
                        ' Carrega informações do arquivo a ser zipado
                        Dim x_File As FileInfo = My.Computer.FileSystem.GetFileInfo(CType(arquivos(count), String))
                        ' Checa se o arquivo possui informações (prevenindo a falta de permissão de leitura como Código de erro)

                        If x_File.Length > 0 Then
                            ' Zero-length files are kept out of the archive. They are still in
                            ' arquivosZip, so they are deleted with the rest.
                            x_Zip.AddFile(CType(arquivos(count), String), "")
                        End If
                    Else
                        Exit For
                    End If

                Next
                x_Zip.Save()

                'Exclui os arquivos compactados
                For count = 0 To arquivosZip.Count - 1
                    ' Deletion happens only after Save succeeds. If Save throws, the catch ends
                    ' the routine and the files are zipped on a later run.
                    File.Delete(CType(arquivosZip(count), String))
                Next

                ' Verifica se o diretório de envio existe e cria caso não
                If Directory.Exists(My.Application.Info.DirectoryPath & "\Envio").Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Envio")
                End If
                Trace.TraceLog("SamsungDirectAccounting", "Movendo o arquivo " & x_NameFileZip.ToUpper() & " para a pasta de Envio")
                File.Move(x_NameFileZip, My.Application.Info.DirectoryPath & "\Envio\" & Path.GetFileName(x_NameFileZip))
            Loop
            Trace.TraceLog("SamsungDirectAccounting", "Compactação de logs de bilhetagem finalizada!")
        Catch ex As Exception
            ' UltimoEnvio is set even after a failure, so the next attempt waits another hour.
            Trace.TraceLog("SamsungDirectAccounting", "Falha na rotina de compactação! " & ex.Message)
        End Try

        ' Informa a data do método ser executado
        UltimoEnvio = DateTime.Now

    End Sub

#End Region

#Region "Funções"
    ''' <summary>
    ''' This returns the first IPv4 address of the host. It returns an empty string when there is
    ''' none, and the machine name when the DNS lookup throws.
    ''' </summary>
    Function GetServerIP() As String
        Dim sIpAddress As String
        sIpAddress = ""
        Try
            Dim strHostName As String = System.Net.Dns.GetHostName
            Dim objIPHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
            Dim objIPAddress As System.Net.IPAddress
            For Each objIPAddress In objIPHostEntry.AddressList
                If objIPAddress.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    sIpAddress = objIPAddress.ToString()
                    Exit For
                End If
            Next
        Catch
            sIpAddress = My.Computer.Name
        End Try
        Return sIpAddress
    End Function

    ''' <summary>
    ''' Rotina de tratamento da impressora Samsung M4080FX
    ''' (04/08/2014)
    ''' </summary>
    Function M4080FX(ByVal Modelo As String, ByVal Serial As String, ByVal Endereco As String, ByVal DominioPja As String) As Boolean
        Try
            Trace.TraceLog("SamsungDirectAccounting", "Iniciando Function M4080FX(" & Modelo & "," & Serial & "," & Endereco & "," & DominioPja & ")")
            Trace.TraceLog("SamsungDirectAccounting", "Buscando por arquivos de csv para " & Serial)

            Dim csvs As New ArrayList
            csvs.Clear()
            ' Coleta log csv do diretório
            csvs.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\AuditorLog\" & Serial, "*.csv"))

            'Espera 5 segundos para realizar o processo de leitura
            Thread.Sleep(5000)

            ' Faz o loop nos arquivos
            Trace.TraceLog("SamsungDirectAccounting", "Arquivos encontrados: " & csvs.Count)
            ' The file list is taken before the 5 second wait. Files that arrive during the wait
            ' are read on the next cycle.
            For ii = 0 To csvs.Count - 1
                Try
                    Trace.TraceLog("SamsungDirectAccounting", "Lendo o arquivo " & csvs(ii))
                    Dim lines As New ArrayList
                    lines.Clear()
                    Dim culture As New System.Globalization.CultureInfo("pt-BR")
                    ' The pt-BR culture is used only to pick the ANSI code page (Windows-1252).
                    ' Dates and numbers below are parsed with the thread's current culture.
                    Dim Reader As New System.IO.StreamReader(csvs(ii).ToString, System.Text.Encoding.GetEncoding(culture.TextInfo.ANSICodePage))
                    Do While Not Reader.EndOfStream
                        lines.Add(Reader.ReadLine)
                    Loop
                    Reader.Close()
                    Reader.Dispose()
                    Trace.TraceLog("SamsungDirectAccounting", "Arquivo lido!")
                    Trace.TraceLog("SamsungDirectAccounting", "Linhas do arquivo: " & lines.Count)
                    ' Inicia do 1 que é onde começam as linhas com dados
                    For i = 1 To lines.Count - 1
                        Try
                            Dim line() As String = lines(i).ToString.Split(ControlChars.Tab)
                            ' Implicit String to Integer conversion throws on non-numeric text.
                            ' That row alone fails.
                            Dim ID As Integer = line(0)
                            Dim LogType As String = line(1)
                            Dim SubType As String = line(2)
                            Dim User As String = line(3)
                            Dim Type As String = line(6)
                            Dim Status As String = line(7)
                            Dim Jobname As String = line(10)
                            ' CDate throws on a value the current culture cannot parse. The output
                            ' is always normalized to yyyy-MM-dd HH:mm:ss.
                            Dim Data_Hora As String = Format(CDate(line(11)), "yyyy-MM-dd HH:mm:ss")
                            Dim Paginas_Original As Integer = line(14)
                            Dim Paginas_total As Integer = line(15)
                            Dim Copias As Integer = line(16)
                            Dim Cor As String = line(18)
                            Dim Midia As String = line(22)
                            Dim Duplex As String = line(24)

                            ' Escreve resultado no log
                            Trace.TraceLog("SamsungDirectAccounting", "LogType: " & LogType)
                            Trace.TraceLog("SamsungDirectAccounting", "SubType: " & SubType)
                            Trace.TraceLog("SamsungDirectAccounting", "User: " & User)
                            Trace.TraceLog("SamsungDirectAccounting", "Type: " & Type)
                            Trace.TraceLog("SamsungDirectAccounting", "Status: " & Status)
                            Trace.TraceLog("SamsungDirectAccounting", "JobName: " & Jobname)
                            Trace.TraceLog("SamsungDirectAccounting", "Data_Hora: " & Data_Hora)
                            Trace.TraceLog("SamsungDirectAccounting", "Paginas_Original: " & Paginas_Original)
                            Trace.TraceLog("SamsungDirectAccounting", "Paginas_Total: " & Paginas_total)
                            Trace.TraceLog("SamsungDirectAccounting", "Copias: " & Copias)
                            Trace.TraceLog("SamsungDirectAccounting", "Cor: " & Cor)
                            Trace.TraceLog("SamsungDirectAccounting", "Midia: " & Midia)
                            Trace.TraceLog("SamsungDirectAccounting", "Duplex: " & Duplex)
                            Trace.TraceLog("SamsungDirectAccounting", "")

                            ' Tratamento dos dados para o Stamp Docs
                            If SubType.ToLower.Equals("print job") Or SubType.ToLower.Equals("copy job") Then

                                ' Only completed print and copy jobs produce a record, compared
                                ' case-insensitively. All other rows are logged only, and they are
                                ' lost when the file is deleted. After this point, a user of the
                                ' form name@domain keeps only name.
                                If Status.ToLower.Equals("completed") Then

                                    Select Case SubType.ToLower
                                        Case "scan job"
                                            SubType = "scan"
                                            Paginas_total = Paginas_Original

                                        Case "print job"
                                            SubType = "print"

                                        Case "copy job"
                                            SubType = "copy"

                                        Case Else
                                            SubType = "print"

                                    End Select

                                    ' Identifica se há @
                                    If User.Contains("@") Then
                                        ' Localiza a " @ "
                                        Dim ArrayUser() As String = User.Split("@")
                                        ' Atualiza variável com o resultado
                                        User = ArrayUser(0)
                                    End If
                                    ' Trata colunas
                                    If Duplex.ToLower.Equals("on") Then
                                        ' "on" means two-sided and anything else one-sided. The
                                        ' value is passed on as an integer.
                                        Duplex = "2"
                                    Else
                                        Duplex = "1"
                                    End If
                                    ' Tratamento da coluna Cor
                                    If Cor.ToLower.Equals("mono") Then
                                        ' Anything other than "mono", including an empty field, is
                                        ' recorded as color.
                                        Cor = "n"
                                    Else
                                        Cor = "s"
                                    End If
                                    ' Tratamento da coluna Jobname
                                    If Type.ToLower.Equals("usb print") Then
                                        ' The prefix is added before the empty-name check below.
                                        ' An empty USB job name therefore becomes "[USB PRINT] "
                                        ' rather than "desconhecido".
                                        Jobname = "[USB PRINT] " & Jobname
                                    End If

                                    If Midia.Trim.Equals(String.Empty) Then
                                        Midia = "-"
                                    End If
                                    If Jobname.Trim.Equals(String.Empty) Then
                                        Jobname = "desconhecido"
                                    End If
                                    ' Grava o arquivo .procx no diretório [C:\Stamp Docs\PJA\<Nome de Impressora>\PrintJobs]
                                    Dim BillingPJA As New MakeBillingFile
                                    ' Grava impressão
                                    BillingPJA.CreateBillingFiles(Parceiro, Cliente, "SDA", 2, My.Computer.Name, GetServerIP(), My.Computer.Info.OSFullName.Trim, "-", User, DominioPja, SubType, ID, Jobname, 0, Paginas_total, Paginas_Original, Paginas_total, Copias, Midia, 0, Cor, CInt(Duplex), Data_Hora, "-", "-", "-", Modelo, Serial, Endereco, CStr(0))

                                End If

                            End If

                        Catch ex As Exception
                            ' A failed row is logged and skipped. The file is still deleted after
                            ' the loop, so that row is not read again.
                            Trace.TraceLog("SamsungDirectAccounting", "Falha ao ler a linha " & i & " Valor: " & lines(i) & " - " & ex.Message)
                        End Try
                    Next
                    ' Finaliza o loop de leitura do arquivo
                    Trace.TraceLog("SamsungDirectAccounting", "Arquivo Finalizado!")
                    ' Exclui o arquivo de LogType para evitar relanslamento dos dados
                    My.Computer.FileSystem.DeleteFile(csvs(ii))
                    Trace.TraceLog("SamsungDirectAccounting", "Arquivo Excluido!")
                Catch ex As Exception
                    ' If the file cannot be opened or read, the delete is not reached, and the
                    ' whole file is read again on the next cycle.
                    Trace.TraceLog("SamsungDirectAccounting", "Falha ao ler o arquivo " & csvs(ii) & " - " & ex.Message)
                End Try

            Next
            ' Finaliza o loop de leitura dos arquivos
            Return True
        Catch ex As Exception
            Trace.TraceLog("SamsungDirectAccounting", "Falha ao executar Function M4080FX - " & ex.Message)
            Return False
        End Try
    End Function
#End Region

End Class
