''' <summary>
''' Scans the device address files in the Base folder beside the executable, and writes a monitoring
''' file named after the serial for each device whose model text matches one fixed model code. It
''' also asks a device's web interface to back up its system log over SMB to a given share. It
''' writes one XML record per print job into the Jobs folder and then encrypts it. Every method
''' reports failures the same way: it appends a block of timestamped lines to the shared logSys
''' buffer and then calls GravaLogError, which appends the buffer to the error log and empties it,
''' so lines must be added before that call.
''' </summary>
Public Class Samsung

    ''' <summary>
    ''' Buffer holding the lines of the current error block; GravaLogError clears it after every
    ''' flush attempt, including one whose write failed, so a failed write drops those lines for
    ''' good.
    ''' </summary>
    Private logSys As ArrayList = New ArrayList

    ''' <summary>
    ''' Registers devices only once: a monitoring file that already exists is left as it is, so a
    ''' later change to a device's address in Base is not carried into it.
    ''' </summary>
    Public Sub SearchSamsungsOnMonitor()


        Dim Files() As String

        Try
            ' GetFiles returns full paths of every file in Base whatever its extension; a missing
            ' folder throws, which is logged and ends the method before the loop.
            Files = IO.Directory.GetFiles(My.Application.Info.DirectoryPath & "\Base")
        Catch ex As Exception
            logSys.Add("PJA============================================================================================================================")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao carregar da base de endereços impressoras Samsung [LoadPrintersOnMonitor]")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            logSys.Add("===============================================================================================================================")
            GravaLogError()
            Exit Sub
        End Try


        'Percorre todos os arquivos sando sua informações para a monitoração
        For fln As Integer = 0 To Files.Count - 1

            ' Each file has its own Try, so one unreadable or malformed file is logged and the
            ' loop goes on with the next.
            Try

                Dim xmlDoc As New Xml.XmlDocument()
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched while it loads.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(Files(fln))

                ' Fields are read by child position (0 address, 3 full model, 4 model, 5 serial; 1
                ' and 2 are unused). A missing INFO root or too few children gives Nothing, and
                ' reading InnerText then throws into the per-file Catch.
                Dim xmlEndereco As String = xmlDoc.SelectSingleNode("INFO").ChildNodes(0).InnerText
                Dim fullmodel As String = xmlDoc.SelectSingleNode("INFO").ChildNodes(3).InnerText
                Dim xmlModelo As String = xmlDoc.SelectSingleNode("INFO").ChildNodes(4).InnerText
                Dim xmlSerial As String = xmlDoc.SelectSingleNode("INFO").ChildNodes(5).InnerText

                ' The full model text is cut out of the model text before comparing; for example,
                ' model "X M4080FX" with full model "X" leaves " M4080FX", which trims to a match.
                If xmlModelo.Replace(fullmodel, "").Trim.Equals("M4080FX") Then

                    ' Creates all three working folders, including their parent folders, before
                    ' any file is written into them.
                    If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Base").Equals(False) Then
                        IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Base")
                    End If

                    If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\SMSNGCSV").Equals(False) Then
                        IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\SMSNGCSV")
                    End If

                    If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs").Equals(False) Then
                        IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs")
                    End If

                    '===================================================================================================================================================================================================================================================================
                    'Verifica se o arquivo de monitoração já existe, caso não exista cria um novo
                    If IO.File.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Base\" & xmlSerial.Trim).Equals(False) Then

                        Try

                            ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8.
                            Dim xmlAddPrinter As New Xml.XmlTextWriter(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Base\" & xmlSerial.Trim, Nothing)
                            xmlAddPrinter.WriteStartDocument()
                            xmlAddPrinter.Formatting = Xml.Formatting.Indented
                            xmlAddPrinter.WriteStartElement("INFO")
                            xmlAddPrinter.WriteElementString("ENDERECO", xmlEndereco)
                            xmlAddPrinter.WriteElementString("MODELO", xmlModelo.Trim)
                            xmlAddPrinter.WriteElementString("SERIAL", xmlSerial.Trim)
                            ' LEITURA starts empty and ACCOUNTING_TYPE starts as CSV for every
                            ' newly registered device.
                            xmlAddPrinter.WriteElementString("LEITURA", "")
                            xmlAddPrinter.WriteElementString("ACCOUNTING_TYPE", "CSV")
                            xmlAddPrinter.WriteEndElement()
                            xmlAddPrinter.Close()
                        Catch ex As Exception

                            logSys.Add("PJA============================================================================================================================")
                            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao adicionar equipamento na monitoração [LoadPrintersOnMonitor]")
                            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Endereço: " & xmlEndereco)
                            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Modelo: " & xmlModelo)
                            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                            logSys.Add("===============================================================================================================================")
                            GravaLogError()

                        End Try


                    End If
                    '===================================================================================================================================================================================================================================================================

                End If

            Catch ex As Exception

                logSys.Add("PJA============================================================================================================================")
                logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao ler arquivos de endereço de monitoração [LoadPrintersOnMonitor]")
                logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                logSys.Add("===============================================================================================================================")
                GravaLogError()

            End Try

        Next

    End Sub
    ''' <summary>
    ''' Makes one HTTP GET that asks the device at Endereco to push its log backup to Server over
    ''' SMB on fixed port 139 with the given login. Each value except Endereco is percent-escaped so
    ''' characters such as &amp; or = cannot split the query; for example, the password "a&amp;b" is
    ''' sent as "a%26b". Nothing is returned, so a failure shows only in the error log.
    ''' </summary>
    Public Sub GetFileAccounting(ByVal Endereco As String, ByVal Share As String, ByVal Server As String, ByVal Domain As String, ByVal User As String, ByVal Senha As String)

        Dim HttpAddress As String = "http://" + Endereco + "/sws.application/systemLog/logconfigurationManualBackup.sws?protocolValue=smb&serverAddrValue=" + Uri.EscapeDataString(Server) + "&serverPortValue=139&anonymousValue=false&loginNameValue=" + Uri.EscapeDataString(User) + "&passwordValue=" + Uri.EscapeDataString(Senha) + "&domainValue=" + Uri.EscapeDataString(Domain) + "&pathValue=" + Uri.EscapeDataString(Share)

        ' Send the request
        Try

            ' The response body is never read; only success matters, since a non-success status
            ' makes GetResponse throw a WebException that reaches the Catch.
            Dim request = CType(System.Net.WebRequest.Create(HttpAddress), System.Net.HttpWebRequest)
            Dim response = CType(request.GetResponse, System.Net.HttpWebResponse)
            response.Close()
            response = Nothing

        Catch ex As Exception

            ' This block opens with a plain line of equals signs, unlike the PJA-prefixed header
            ' the other methods write.
            logSys.Add("===============================================================================================================================")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao obter arquivo de accounting [GetFileAccounting]")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & Endereco)
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            logSys.Add("===============================================================================================================================")
            GravaLogError()

        End Try

    End Sub
    ''' <summary>
    ''' Returns True once the job XML is written, even if the encryption step then fails; it returns
    ''' False only when folder creation, naming or writing throws.
    ''' </summary>
    Public Function CreateBillingFiles(ByVal Revenda As String, ByVal Cliente As String, ByVal OrigemAccounting As String, ByVal Confianca As Integer, ByVal ServerName As String, ByVal ServerAddress As String, ByVal ServerOS As String, ByVal HostPrintQueue As String, ByVal Owner As String, ByVal Domain As String, ByVal Tipo As String, ByVal JobId As Integer, ByVal Document As String, ByVal ColorPages As Integer, ByVal MonoPages As Integer, ByVal TotalPages As Integer, ByVal PagesPrinted As Integer, ByVal Copies As Integer, ByVal PaperSize As String, ByVal Size As Integer, ByVal Color As String, ByVal Duplex As Integer, ByVal TimeSubmitted As String, ByVal Name As String, ByVal DriverName As String, ByVal PortName As String, ByVal DeviceModel As String, ByVal DeviceSerial As String, ByVal DeviceAddress As String, ByVal Resolution As Integer) As Boolean

        Try

            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs").Equals(False) Then
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs")
            End If

            ' The name joins origin, reseller, client, the model with its spaces removed, the
            ' trimmed and space-free serial, and a 17-digit timestamp down to milliseconds. Two
            ' calls for the same device in the same millisecond get the same name, and the second
            ' overwrites the first .pja.
            Dim FileName As String = "PJA_" & OrigemAccounting & "_" & Revenda & "_" & Cliente & "_" & DeviceModel.Replace(" ", "") & DeviceSerial.Trim.Replace(" ", "") & Format(Date.Now, "ddMMyyyyHHmmssfff")

            Dim xmlAddPrinter As New Xml.XmlTextWriter(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs\" & FileName + ".pja", Nothing)

            xmlAddPrinter.WriteStartDocument()
            xmlAddPrinter.Formatting = Xml.Formatting.Indented
            xmlAddPrinter.WriteStartElement("PJA")
            xmlAddPrinter.WriteElementString("CLIENTE", Cliente)
            xmlAddPrinter.WriteElementString("ORIGEM", OrigemAccounting)
            ' Integer arguments are turned into their decimal text by implicit conversion to match
            ' the string parameter, e.g. 5 becomes "5".
            xmlAddPrinter.WriteElementString("CONFIANCA", Confianca)
            xmlAddPrinter.WriteElementString("SERVERNAME", ServerName)
            xmlAddPrinter.WriteElementString("SERVERADDRESS", ServerAddress)
            xmlAddPrinter.WriteElementString("SERVEROS", ServerOS)
            xmlAddPrinter.WriteElementString("HOSTPRINTQUEUE", HostPrintQueue)
            xmlAddPrinter.WriteElementString("OWNER", Owner)
            xmlAddPrinter.WriteElementString("DOMAIN", Domain)
            xmlAddPrinter.WriteElementString("TIPO", Tipo)
            xmlAddPrinter.WriteElementString("JOBID", JobId)
            xmlAddPrinter.WriteElementString("DOCUMENT", Document)
            xmlAddPrinter.WriteElementString("COLORPAGES", ColorPages)
            xmlAddPrinter.WriteElementString("MONOPAGES", MonoPages)
            xmlAddPrinter.WriteElementString("TOTALPAGES", TotalPages)
            xmlAddPrinter.WriteElementString("PAGESPRINTED", PagesPrinted)
            xmlAddPrinter.WriteElementString("COPIES", Copies)
            xmlAddPrinter.WriteElementString("PAPERSIZE", PaperSize)
            xmlAddPrinter.WriteElementString("SIZE", Size)
            xmlAddPrinter.WriteElementString("COLOR", Color)
            xmlAddPrinter.WriteElementString("DUPLEX", Duplex)
            xmlAddPrinter.WriteElementString("TIMESUBMITTED", TimeSubmitted)
            xmlAddPrinter.WriteElementString("NAME", Name)
            xmlAddPrinter.WriteElementString("DRIVERNAME", DriverName)
            xmlAddPrinter.WriteElementString("PORTNAME", PortName)
            xmlAddPrinter.WriteElementString("DEVICEMODEL", DeviceModel)
            xmlAddPrinter.WriteElementString("DEVICESERIAL", DeviceSerial)
            xmlAddPrinter.WriteElementString("DEVICEADDRESS", DeviceAddress)
            xmlAddPrinter.WriteElementString("JOBRESOLUTION", Resolution)
            ' REVENDA is written last even though it is the first parameter; this element order is
            ' the file layout.
            xmlAddPrinter.WriteElementString("REVENDA", Revenda)
            xmlAddPrinter.WriteEndElement()
            xmlAddPrinter.Close()

            Try
                ' The .pja is deleted only after EncryptFile has produced the .cpja without
                ' throwing; if it throws, the plain .pja stays in Jobs and the function still
                ' returns True.
                Printers.FileCrypto.EncryptFile(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs\" & FileName + ".pja", My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs\" & FileName + ".cpja", "PjaCrypt")
                IO.File.Delete(My.Application.Info.DirectoryPath & "\PJA\Samsung Direct Accounting\Jobs\" & FileName + ".pja")
            Catch ex As Exception

                logSys.Add("PJA============================================================================================================================")
                logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao Criptografar arquivo com dados de bilhetagem [CreateBillingFiles]")
                logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                logSys.Add("===============================================================================================================================")
                GravaLogError()
            End Try

            Return True

        Catch ex As Exception
            ' Assigning to the function name sets the return value, which is returned when
            ' execution falls through to End Function.
            CreateBillingFiles = False
            logSys.Add("PJA============================================================================================================================")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha ao escrever arquivo com dados de bilhetagem [CreateBillingFiles]")
            logSys.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            logSys.Add("===============================================================================================================================")
            GravaLogError()
        End Try


    End Function
    ''' <summary>
    ''' Appends the buffered lines to one error log file. When that file is larger than 10240000
    ''' bytes, it is deleted and started again, so all older entries are lost at once. Any exception
    ''' while writing is swallowed.
    ''' </summary>
    Public Sub GravaLogError()

        Try
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Logs\Error\").Equals(False) Then
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Logs\Error\")
            End If

            Dim swLogSystem As IO.StreamWriter

            Dim InfoFile As New IO.FileInfo(My.Application.Info.DirectoryPath & "\Logs\Error\TorneRoPjaSamsung.log")

            If InfoFile.Exists.Equals(True) Then
                ' The size is checked before this block is written, so the file can end up larger
                ' than the limit by one block.
                If InfoFile.Length > 10240000 Then
                    InfoFile.Delete()
                End If
            End If

            If IO.File.Exists(My.Application.Info.DirectoryPath & "\Logs\Error\TorneRoPjaSamsung.log").Equals(False) Then
                swLogSystem = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\Logs\Error\TorneRoPjaSamsung.log")
                swLogSystem.Close()
            End If

            If IO.File.Exists(My.Application.Info.DirectoryPath & "\Logs\Error\TorneRoPjaSamsung.log") Then
                ' Opens the log in append mode, so each flush adds to the end of the file without
                ' rewriting it.
                swLogSystem = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\Logs\Error\TorneRoPjaSamsung.log", True)
                For i As Integer = 0 To logSys.Count - 1
                    swLogSystem.WriteLine(logSys.Item(i))
                Next
                swLogSystem.Close()
            End If

        Catch ex As Exception

        End Try

        ' Clear sits outside the Try, so it runs even when writing failed.
        logSys.Clear()

    End Sub

End Class
