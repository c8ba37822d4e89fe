' Scans network addresses for printers in one of three ways: across every host range stored as a
' .subnet file name, across one chosen range, or across each device file in the Base folder. Each
' address found is listed with its model and serial. On load it takes a named mutex so only one
' instance runs, reads CONFIG.xml, loads SearchConfig.xml into fields and controls, and fills the
' search combo whose index picks the scan. Every scan loop passes each address to
' Consulta.SearchNewNetworkPrinter and pumps messages with Application.DoEvents so the stop button
' can set the shared StopRead flag. Import writes one XML file per address into Base, and the base
' scan later enumerates those files.
Imports System.Threading
Imports System.Text.RegularExpressions

Public Class TorneRoSearchPrinters
    ''' <summary>
    ''' Range names, each a .subnet file name without its extension; Carrega_SubNet refills this
    ''' list before each all-subnet scan.
    ''' </summary>
    Dim SubNet As New ArrayList
    ''' <summary>
    ''' Every scan sends each address through this object's SearchNewNetworkPrinter and parses the
    ''' string it returns.
    ''' </summary>
    Dim Consulta As New Printers.GetData
    Dim Revenda As String
    Dim Cliente As String
    ''' <summary>
    ''' DeviceCount is reset at the start of each scan and shown in lblDevCount after every listed
    ''' hit.
    ''' </summary>
    Dim DeviceCount As Integer
    ''' <summary>
    ''' Set by Button1 and polled by every scan loop after each address; each scan clears it again
    ''' when it starts.
    ''' </summary>
    Dim StopRead As Boolean
    ''' <summary>
    ''' PingUse through DefaultCommunity are filled by LoadSearchConfig from SearchConfig.xml and
    ''' mirrored into the option controls.
    ''' </summary>
    Dim PingUse As Boolean
    Dim PingTimeOut As Integer
    Dim RawLprUse As Boolean
    Dim TcpTimeOut As Integer
    Dim DefaultCommunity As String
    ''' <summary>
    ''' Kept as a field so the named mutex stays open, and owned, for as long as the form exists.
    ''' </summary>
    Dim APP_MUTEX As Mutex


    Private Sub TorneRoSearchPrinters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim NOME_MUTEX As String = "SINGLE_INSTANCE_APP_MUTEX"
        APP_MUTEX = New Mutex(False, NOME_MUTEX)
        ' A timeout of 0 makes WaitOne return at once; it returns False when another process
        ' already owns the mutex, and this instance then closes its handle and ends.
        Dim APP_MUTEX_OBTIDO As Boolean = APP_MUTEX.WaitOne(0, False)
        If Not APP_MUTEX_OBTIDO Then
            APP_MUTEX.Close()
            APP_MUTEX = Nothing
            End
        End If
        Try
            'LÊ O XML DE CONFIGURAÇÕES
            Dim doc As New Xml.XmlDocument
            ' With no resolver, the loader does not fetch external resources such as DTDs
            ' referenced by the file.
            doc.XmlResolver = Nothing
            Dim nome As String = My.Application.Info.DirectoryPath & "\CONFIG.xml"
            doc.Load(nome)
            ' Values are read by position: the first child of INFO becomes Revenda and the second
            ' becomes Cliente, so reordering the file swaps them. A missing node throws, and the
            ' handler below ends the program.
            Me.Revenda = doc.SelectSingleNode("INFO").ChildNodes(0).InnerText 'Revenda
            Me.Cliente = doc.SelectSingleNode("INFO").ChildNodes(1).InnerText 'Cliente
        Catch ex As Exception
            MsgBox("Erro ao carregar arquivo de configuração" & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
            End
        End Try

        ' LoadSearchConfig writes a default SearchConfig.xml when none exists; if loading still
        ' fails it shows a message and returns False, but the form keeps loading.
        LoadSearchConfig()
        Carregar_Combo_Seach()
    End Sub

    Public Function Carrega_SubNet() As Integer
        Try
            ' Cleared first so that repeated scans do not pile up duplicate range names.
            SubNet.Clear()
            Dim ArrayPath As String() = IO.Directory.GetFiles(My.Application.Info.DirectoryPath + "\Base\SubNet", "*.subnet")
            Dim Rang As Integer = ArrayPath.Count - 1
            For Count As Integer = 0 To Rang
                SubNet.Add(IO.Path.GetFileNameWithoutExtension(ArrayPath(Count)))
            Next
            ' Returns 0 both when the folder holds no .subnet files and after an error, and
            ' Buscar_Todas_Subnet treats both as no subnets.
            Return SubNet.Count
        Catch ex As Exception
            MsgBox("Erro ao carregar sub-redes do módulo" & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' End stops the whole process immediately, including any scan still running inside a DoEvents
    ''' loop.
    ''' </summary>
    Private Sub TorneRoSearchPrinters_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        End
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        ' The index meaning depends on the order set by Carregar_Combo_Seach. Index -1 (no
        ' selection) runs nothing.
        If cmb_Search.SelectedIndex.Equals(0) Then
            Buscar_Todas_Subnet()
        Else
            If cmb_Search.SelectedIndex.Equals(1) Then
                Buscar_Base()
            Else
                If cmb_Search.SelectedIndex > 1 Then
                    Buscar_Espec_SubNet()
                Else

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Base64 text is decoded, decrypted with Rijndael using a key and IV derived from two fixed
    ''' strings, and the plaintext bytes are read as UTF-16. Info is converted to String implicitly
    ''' by Convert.FromBase64String.
    ''' </summary>
    Public Function Decrypt(ByVal Info As Object) As String
        'Descriptografar
        Dim sPass = "PASSWORD_PLACEHOLDER" 'Chave 1
        Dim sSalt() As Byte = System.Text.Encoding.UTF8.GetBytes("SALT_PLACEHOLDER") 'Chave 2
        ' PBKDF2 derivation with the class's default iteration count; the same password and salt
        ' always give the same bytes.
        Dim rfc As New System.Security.Cryptography.Rfc2898DeriveBytes(sPass, sSalt)
        'Criando o objeto que fará a decriptografia...
        Dim rd As New System.Security.Cryptography.RijndaelManaged
        ' Successive GetBytes calls return consecutive bytes of one derived stream, so the key is
        ' bytes 0–15 and the IV bytes 16–31. A 16-byte key means 128-bit Rijndael.
        rd.Key = rfc.GetBytes(16) 'Atribuindo o Chave1 e 2 junto com sSalt 
        'à chave de criptografia...
        rd.IV = rfc.GetBytes(16)
        'Atribuindo o Chave1 e 2 junto com sSalt à chave de descriptografia...
        'simples array de bytes para temporariamente receber os bytes da string
        'criptografada que enviaremos xra descriptografia...
        Dim inData() As Byte = Convert.FromBase64String(Info)
        Dim fullDecript As String
        'Objeto para receber o stream de bytes da string em seu formato final, 
        'isto é, inteligível...
        Using sz As New System.IO.MemoryStream(inData)
            Using outcompressStream As New System.IO.MemoryStream
                ' In Read mode the CryptoStream decrypts as it is read and strips padding at the
                ' end. A wrong key or corrupted input raises a CryptographicException, which is
                ' not caught here.
                Using outStream As New System.Security.Cryptography.CryptoStream(sz, rd.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Read) 'Objeto para extrair os bytes da string criptografada enviada...
                    'Extrai o conteúdo de outStream para o stream outcompressStream...
                    moveBytes(outStream, outcompressStream)
                    'Finalmente tira o array de bytes de outcompressStream
                    Dim outCompress() As Byte = outcompressStream.ToArray
                    'Cria um objeto que interpretará os bytes extraídos como caracteres
                    'num formato legível...
                    Dim UE As New System.Text.UnicodeEncoding
                    ' UnicodeEncoding is UTF-16 little-endian, so the encrypted text must have
                    ' been encoded the same way to come back intact.
                    fullDecript = UE.GetString(outCompress)
                End Using
            End Using
        End Using

        Return fullDecript
    End Function

    ''' <summary>
    ''' Copies the source stream to the destination until Read returns 0, which is how end of stream
    ''' is reported.
    ''' </summary>
    Public Sub moveBytes(ByVal fonte As System.IO.Stream, ByVal destino As System.IO.Stream)
        ' In VB the bound 2048 gives 2049 elements; each read asks for Length - 1, which is 2048
        ' bytes.
        Dim bytes(2048) As Byte 'buffer
        Dim r As Integer = fonte.Read(bytes, 0, bytes.Length - 1)
        'reparar que uma chamada de Read é feita ANTES do laço
        Do While r <> 0
            'lendo dos dados criptografados e já escrevendo
            destino.Write(bytes, 0, r)
            r = fonte.Read(bytes, 0, bytes.Length - 1)
            'parou de ler quando não há mais dados no array bytes
        Loop
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A running scan sees this flag only after its current probe returns and DoEvents runs;
        ' the probe in progress is not interrupted.
        Me.StopRead = True
        Me.pgAndamento.Value = 0
        Me.lblSNetAtual.Text = "0.0.0.0 > 0"
        Me.lblEndereco.Text = "0.0.0.0"
    End Sub

    Private Sub cmd_ImportEnderecos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_ImportEnderecos.Click
        Try
            ' The folder is created so the file dialog always has an existing starting directory.
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Import").Equals(False) Then
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Import")
            End If
            LocateFileImport.InitialDirectory = My.Application.Info.DirectoryPath & "\Import"

            Dim FilePath As String = String.Empty
            If LocateFileImport.ShowDialog().Equals(Windows.Forms.DialogResult.OK) Then
                FilePath = LocateFileImport.FileName 'Localizando arquivo de importação 
            End If
            LocateFileImport.Dispose()

            ' A cancelled dialog leaves FilePath empty, so nothing is read.
            If Not FilePath = String.Empty Then
                'INICIAR LEITURA E IMPORTAÇÃO! 
                Dim Contador As Integer = 0
                Dim CsvRead As New IO.StreamReader(FilePath)
                Do While Not CsvRead.EndOfStream
                    Dim LineRead As String = CsvRead.ReadLine
                    ' Each raw line is both the device file name under Base and the address
                    ' written into it, with no trimming. Addresses that already have a file are
                    ' skipped, which keeps their stored settings.
                    If IO.File.Exists(My.Application.Info.DirectoryPath & "\Base\" & LineRead).Equals(False) Then
                        Create_Device(LineRead, "public", "")
                    End If
                    ' Counts every line, including skipped and blank ones. For example, 10 lines
                    ' of which 3 already exist still report 10.
                    Contador += 1
                Loop
                CsvRead.Close()
                CsvRead.Dispose()
                MsgBox("Importação efetuada com sucesso!" & vbCr & "Endereços Importados: " & Contador)
            End If
        Catch ex As Exception
            MsgBox("Falha Genérica." & vbCr & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an XML file named exactly host_ip, with no extension, into Base. Its INFO root holds
    ''' the address, SNMP community and version, plus empty manufacturer, model, serial and reading
    ''' fields. Buscar_Base later treats the file name as the address to probe.
    ''' </summary>
    Sub Create_Device(ByVal host_ip As String, ByVal com_snmp As String, ByVal ver_snmp As String)
        Try
            'CRIANDO AS TAGS
            Dim escreve As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(My.Application.Info.DirectoryPath & "\Base\" & host_ip, Nothing)
            Dim prim_elemento_obr As String = "INFO"
            Dim prim_elemento_filho As String = "ENDERECO"
            Dim prim_elemento_filho2 As String = "COM_SNMP"
            Dim prim_elemento_filho3 As String = "VER_SNMP"
            Dim prim_elemento_filho4 As String = "FABRICANTE"
            Dim prim_elemento_filho5 As String = "MODELO"
            Dim prim_elemento_filho6 As String = "SERIAL"
            Dim prim_elemento_filho7 As String = "LEITURA"

            'INICIANDO O DOCUMENTO
            escreve.WriteStartDocument()

            'ADICIONANDO IDENTAÇÃO
            escreve.Formatting = Xml.Formatting.Indented

            'INFORMANDO O PRIMEIRO ELEMENTO OBRIGATÓRIO
            escreve.WriteStartElement(prim_elemento_obr)

            '******************************************************************
            'A PARTIR DAQUI PODE SE ESCREVER OS ELEMENTOS E ELEMENTOS FILHOS

            'ELEMENTOS
            escreve.WriteElementString(prim_elemento_filho, host_ip)
            escreve.WriteElementString(prim_elemento_filho2, com_snmp)
            escreve.WriteElementString(prim_elemento_filho3, ver_snmp)
            escreve.WriteElementString(prim_elemento_filho4, "")
            escreve.WriteElementString(prim_elemento_filho5, "")
            escreve.WriteElementString(prim_elemento_filho6, "")
            escreve.WriteElementString(prim_elemento_filho7, "")
            'FECHANDO O ELEMENTO RAIZ
            escreve.WriteEndElement()

            'FECHANDO E LIBERANDO O OBJETO ESCREVE DA MEMÓRIA
            escreve.Close()
        Catch ex As Exception
            MsgBox("Falha ao salvar equipamento!" & vbCr & ex.Message, MsgBoxStyle.Critical, "DOC|MPS")
        End Try
    End Sub

    Sub Buscar_Todas_Subnet()
        Me.DeviceCount = 0
        Me.lstRangeLido.Items.Clear()
        Me.StopRead = False

        ' Disabled for the whole scan so a click processed during DoEvents cannot start a second
        ' scan inside this one.
        Me.cmdBuscar.Enabled = False
        If Carrega_SubNet() > 0 Then

            For CONT As Integer = 0 To SubNet.Count - 1
                Me.lblSubNet.Text = "LENDO SUBNET " & CONT + 1 & "/" & SubNet.Count
                Try
                    ' Range names have the form a.b.c.start.end. For example, "192.168.1.20.30"
                    ' gives NetSub "192.168.1" and probes hosts 20 through 30.
                    Dim SubNetRange As String = SubNet(CONT).ToString
                    Dim RangeSplit As String() = SubNetRange.Split(".")

                    Dim NetSub = RangeSplit(0) & "." & RangeSplit(1) & "." & RangeSplit(2)
                    ' The fourth and fifth parts are the first and last host numbers, both
                    ' included. For "10.50", that gives Maximum 41 on the progress bar.
                    Dim StartRange As Integer = CInt(RangeSplit(3))
                    Dim EndRange As Integer = CInt(RangeSplit(4))

                    Me.lblSNetAtual.Text = NetSub & "." & StartRange & " > " & EndRange

                    Me.pgAndamento.Maximum = (EndRange - StartRange + 1)
                    Me.pgAndamento.Value = 0

                    'DEVE INICIAR A LEITURA
                    For CONT2 As Integer = StartRange To EndRange
                        Me.lblEndereco.Text = NetSub & "." & CONT2

                        ' An empty reply means nothing was found at this address; any other reply
                        ' is parsed for model and serial.
                        Dim SerialString As String = Me.Consulta.SearchNewNetworkPrinter(NetSub & "." & CONT2)
                        If Not SerialString = "" Then
                            Dim padrao As String = "\[(?<Modelo>.*?)\];\[(?<Serial>.*?)\]"
                            Dim correspondencia As Match = Regex.Match(SerialString, padrao)

                            If correspondencia.Success Then
                                Dim Modelo As String = correspondencia.Groups("Modelo").Value
                                Dim Serial As String = correspondencia.Groups("Serial").Value
                                ' A reply is listed only when neither field equals "PJA".
                                If Not Serial = "PJA" And Not Modelo = "PJA" Then
                                    Me.lstRangeLido.Items.Add(NetSub & "." & CONT2 & " [" & Modelo & " | " & Serial & "]")
                                    Me.DeviceCount = Me.DeviceCount + 1
                                    Me.lblDevCount.Text = Me.DeviceCount

                                End If
                            Else
                                Console.WriteLine("Não foi possível encontrar um padrão correspondente na string.")
                            End If

                        End If

                        ' One step per host, so after the last host Value equals Maximum.
                        Me.pgAndamento.Value = Me.pgAndamento.Value + 1
                        ' Processes queued input and repaints, which lets a Button1 click set
                        ' StopRead before the check below.
                        Application.DoEvents()

                        If Me.StopRead.Equals(True) Then
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    ' A bad range name or a thrown probe ends only this range; the loop then moves
                    ' on to the next subnet.
                    MsgBox("Erro ao ler sub-rede " & SubNet(CONT).ToString & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
                End Try

                ' The inner Exit For leaves only the host loop, so this second check is needed to
                ' stop the subnet loop.
                If Me.StopRead.Equals(True) Then
                    Exit For
                End If
            Next
            ' Also shown after the user stops the scan.
            MsgBox("Concluído!", MsgBoxStyle.Information, "DOC|MPS Search Printers")
        Else
            MsgBox("O sistema não encontrou sub-redes!", MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
        End If

        Me.cmdBuscar.Enabled = True
    End Sub

    Sub Buscar_Espec_SubNet()
        Me.DeviceCount = 0
        Me.lstRangeLido.Items.Clear()
        Me.StopRead = False

        Me.cmdBuscar.Enabled = False
        ' The combo text is the selected range name, in the same a.b.c.start.end form.
        Dim SubNetRange As String = cmb_Search.Text
        Me.lblSubNet.Text = "LENDO SUBNET " & SubNetRange


        Try
            Dim RangeSplit As String() = SubNetRange.Split(".")

            Dim NetSub = RangeSplit(0) & "." & RangeSplit(1) & "." & RangeSplit(2)
            ' If the selected name does not have five parts, or they are not numeric, the scan is
            ' abandoned here with an error message.
            Dim StartRange As Integer = CInt(RangeSplit(3))
            Dim EndRange As Integer = CInt(RangeSplit(4))

            Me.lblSNetAtual.Text = NetSub & "." & StartRange & " > " & EndRange

            ' If EndRange is below StartRange - 1, Maximum would be negative and the ProgressBar
            ' throws, which the handler below catches. If EndRange equals StartRange - 1, Maximum
            ' is 0 and no host is probed.
            Me.pgAndamento.Maximum = EndRange - StartRange + 1
            Me.pgAndamento.Value = 0

            'DEVE INICIAR A LEITURA
            For i As Integer = StartRange To EndRange
                Me.lblEndereco.Text = NetSub & "." & i

                Dim SerialString As String = Me.Consulta.SearchNewNetworkPrinter(NetSub & "." & i)
                If Not SerialString = "" Then
                    Dim padrao As String = "\[(?<Modelo>.*?)\];\[(?<Serial>.*?)\]"
                    Dim correspondencia As Match = Regex.Match(SerialString, padrao)

                    If correspondencia.Success Then
                        Dim Modelo As String = correspondencia.Groups("Modelo").Value
                        Dim Serial As String = correspondencia.Groups("Serial").Value
                        If Not Serial = "PJA" And Not Modelo = "PJA" Then
                            Me.lstRangeLido.Items.Add(NetSub & "." & i & " [" & Modelo & " | " & Serial & "]")
                            Me.DeviceCount = Me.DeviceCount + 1
                            Me.lblDevCount.Text = Me.DeviceCount

                        End If
                    Else
                        Console.WriteLine("Não foi possível encontrar um padrão correspondente na string.")
                    End If

                End If

                Me.pgAndamento.Value = Me.pgAndamento.Value + 1
                Application.DoEvents()

                If Me.StopRead.Equals(True) Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Unlike the all-subnet scan, any error ends this scan without the completion message.
            MsgBox("Erro ao ler sub-rede " & SubNetRange & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
            Me.cmdBuscar.Enabled = True
            Exit Sub
        End Try

        MsgBox("Concluído!", MsgBoxStyle.Information, "DOC|MPS Search Printers")
        Me.cmdBuscar.Enabled = True
    End Sub

    Sub Buscar_Base()
        Me.DeviceCount = 0
        Me.lstRangeLido.Items.Clear()
        Me.StopRead = False

        Me.cmdBuscar.Enabled = False

        Me.lblSubNet.Text = "LENDO SUBNET" & " 0/0"
        Try
            Dim ArBase As New ArrayList
            ArBase.Clear()
            ' GetFiles lists only files directly in Base, so the SubNet folder's contents are left
            ' out. Every file there is probed, using its name as the address.
            ArBase.AddRange(IO.Directory.GetFiles(My.Application.Info.DirectoryPath & "\Base"))

            Me.lblSNetAtual.Text = "0.0.0.0 > 0"
            ' One step per file, matching the one increment per loop pass.
            Me.pgAndamento.Maximum = ArBase.Count
            Me.pgAndamento.Value = 0

            ' Taken once, so every log row from this run carries the same timestamp.
            Dim DateMount As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm")

            Dim LogWrite As New Debug
            ' The header row is passed only when the trace file Log\BASEFULL_Trace.log does not exist
            ' yet, so it is not repeated on later runs.
            If IO.File.Exists(My.Application.Info.DirectoryPath & "\Log\BASEFULL_Trace.log").Equals(False) Then
                ' TraceLog receives the BASEFULL name and the header columns.
                LogWrite.TraceLog("BASEFULL", "ID;ENDERECO;PING;RETORNO")
            End If

            For index As Integer = 0 To ArBase.Count - 1
                Dim IdPrinter As String = String.Empty, Endereco As String = String.Empty
                Dim ErrMount As String = String.Empty
                ' The file name written by Create_Device is the device address.
                Me.lblEndereco.Text = IO.Path.GetFileName(ArBase(index))
                Endereco = IO.Path.GetFileName(ArBase(index))


                Dim SerialString As String = Me.Consulta.SearchNewNetworkPrinter(Endereco)
                If Not SerialString = "" Then
                    Dim padrao As String = "\[(?<Modelo>.*?)\];\[(?<Serial>.*?)\]"
                    Dim correspondencia As Match = Regex.Match(SerialString, padrao)

                    If correspondencia.Success Then
                        Dim Modelo As String = correspondencia.Groups("Modelo").Value
                        Dim Serial As String = correspondencia.Groups("Serial").Value
                        If Not Serial = "PJA" And Not Modelo = "PJA" Then
                            Me.lstRangeLido.Items.Add(Endereco & " [" & Modelo & " | " & Serial & "]")
                            Me.DeviceCount = Me.DeviceCount + 1
                            Me.lblDevCount.Text = Me.DeviceCount
                        End If
                    Else
                        Console.WriteLine("Não foi possível encontrar um padrão correspondente na string.")
                    End If
                End If

                Me.pgAndamento.Value = Me.pgAndamento.Value + 1
                Application.DoEvents()

                ' The check comes before logging, so the address probed when Stop was pressed gets
                ' no log row.
                If Me.StopRead.Equals(True) Then
                    Exit For
                End If

                ' Fields are joined with ";" in the same order as the header row.
                LogWrite.TraceLog("BASEFULL", DateMount & ";" & Endereco & ";" & IdPrinter & ";" & ErrMount)

            Next

        Catch ex As Exception
            MsgBox("Erro ao ler a base" & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DOC|MPS Search Printers")
            Me.cmdBuscar.Enabled = True
            Exit Sub
        End Try
        MsgBox("Concluído!", MsgBoxStyle.Information, "DOC|MPS Search Printers")
        Me.cmdBuscar.Enabled = True
    End Sub

    Sub Carregar_Combo_Seach()
        Try
            ' The two fixed entries come first so indexes 0 and 1 map to the whole-list scans and
            ' range names start at index 2.
            Me.cmb_Search.Items.Clear()
            Me.cmb_Search.Items.Add("Todas as sub-redes cadastradas")
            Me.cmb_Search.Items.Add("Todos os endereços da base")
            Dim ArBaseSubNet As New ArrayList
            ArBaseSubNet.Clear()
            ' If the SubNet folder is missing this throws, and the empty handler leaves
            ' SelectedIndex at -1, so the search button does nothing.
            ArBaseSubNet.AddRange(IO.Directory.GetFiles(My.Application.Info.DirectoryPath & "\Base\SubNet", "*.subnet"))
            For index As Integer = 0 To ArBaseSubNet.Count - 1
                Me.cmb_Search.Items.Add(IO.Path.GetFileNameWithoutExtension(ArBaseSubNet(index)))
            Next
            Me.cmb_Search.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rewrites SearchConfig.xml with one element per setting. Booleans and Integers become text
    ''' such as "True" or "500", which LoadSearchConfig converts back.
    ''' </summary>
    Sub CreateSearchConfigFile(ByVal usePing As Boolean, ByVal pingTimeOut As Integer, ByVal useRawLpr As Boolean, ByVal tcpTimeOut As Integer, ByVal defaultCommunity As String)
        Try
            'CRIANDO AS TAGS
            Dim escreve As New System.Xml.XmlTextWriter(My.Application.Info.DirectoryPath & "\SearchConfig.xml", Nothing)
            Dim prim_elemento_obr As String = "CONFIG"
            Dim prim_elemento_filho As String = "PING"
            Dim prim_elemento_filho2 As String = "PING_TIMEOUT"
            Dim prim_elemento_filho3 As String = "RAW_LPR"
            Dim prim_elemento_filho4 As String = "TCP_TIMEOUT"
            Dim prim_elemento_filho5 As String = "DEFAULT_COMMUNITY"

            'INICIANDO O DOCUMENTO
            escreve.WriteStartDocument()

            'ADICIONANDO IDENTAÇÃO
            escreve.Formatting = Xml.Formatting.Indented

            'INFORMANDO O PRIMEIRO ELEMENTO OBRIGATÓRIO
            escreve.WriteStartElement(prim_elemento_obr)

            '******************************************************************
            'A PARTIR DAQUI PODE SE ESCREVER OS ELEMENTOS E ELEMENTOS FILHOS

            'ELEMENTOS
            escreve.WriteElementString(prim_elemento_filho, usePing)
            escreve.WriteElementString(prim_elemento_filho2, pingTimeOut)
            escreve.WriteElementString(prim_elemento_filho3, useRawLpr)
            escreve.WriteElementString(prim_elemento_filho4, tcpTimeOut)
            escreve.WriteElementString(prim_elemento_filho5, defaultCommunity)

            'FECHANDO O ELEMENTO RAIZ
            escreve.WriteEndElement()

            'FECHANDO E LIBERANDO O OBJETO ESCREVE DA MEMÓRIA
            escreve.Close()


        Catch ex As Exception
            MsgBox("Falha ao escrever arquivo SearchConfig.xml" & vbCr & ex.Message, MsgBoxStyle.Critical, "DOC|MPS")
        End Try
    End Sub

    Function LoadSearchConfig() As Boolean
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\SearchConfig.xml").Equals(False) Then
            ' Defaults used when the file is missing: ping on, ping timeout 500, raw/LPR on, TCP
            ' timeout 150, community "public".
            CreateSearchConfigFile(True, 500, True, 150, "public")
        End If
        Try
            'LE AS INFORMAÇÕES DO XML
            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(My.Application.Info.DirectoryPath & "\SearchConfig.xml")
            ' InnerText is converted implicitly to each field's type. A missing element or text
            ' that cannot convert throws and returns False, and fields already assigned above the
            ' failing line keep their new values.
            Me.PingUse = doc.SelectSingleNode("CONFIG").SelectSingleNode("PING").InnerText
            Me.PingTimeOut = doc.SelectSingleNode("CONFIG").SelectSingleNode("PING_TIMEOUT").InnerText
            Me.RawLprUse = doc.SelectSingleNode("CONFIG").SelectSingleNode("RAW_LPR").InnerText
            Me.TcpTimeOut = doc.SelectSingleNode("CONFIG").SelectSingleNode("TCP_TIMEOUT").InnerText
            Me.DefaultCommunity = doc.SelectSingleNode("CONFIG").SelectSingleNode("DEFAULT_COMMUNITY").InnerText

            Me.chk_UsePing.Checked = Me.PingUse
            Me.chk_UseRaw.Checked = Me.RawLprUse
            ' A NumericUpDown throws when Value is outside its Minimum/Maximum; that is also
            ' caught and makes the load return False.
            Me.num_PingTimeOut.Value = Me.PingTimeOut
            Me.num_RawTimeOut.Value = Me.TcpTimeOut
            Me.txt_DefaultComm.Text = Me.DefaultCommunity
            Return True
        Catch ex As Exception
            MsgBox("Falha ao carregar arquivo SearchConfig.xml" & vbCr & ex.Message, MsgBoxStyle.Critical, "DOC|MPS")
            Return False
        End Try
    End Function

    Private Sub cmd_saveConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_saveConfig.Click
        ' A blank or whitespace-only community is rejected, and nothing is written.
        If Me.txt_DefaultComm.Text.Trim.Equals("") Then
            MsgBox("Informe uma comunidade SNMP padrão!", MsgBoxStyle.Information, "DOC|MPS")
        Else
            ' The settings are written and then read back, so the fields and controls show what
            ' was parsed from disk. The success message appears only when the reload returns True.
            CreateSearchConfigFile(Me.chk_UsePing.Checked, Me.num_PingTimeOut.Value, Me.chk_UseRaw.Checked, Me.num_RawTimeOut.Value, Me.txt_DefaultComm.Text)
            If LoadSearchConfig().Equals(True) Then
                MsgBox("Configurações salvas com sucesso!", MsgBoxStyle.Information, "DOC|MPS")
            End If
        End If
    End Sub

End Class
