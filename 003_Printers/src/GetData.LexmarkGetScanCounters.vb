Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class GetData

    'Declarações de variáveis

    ''' <summary>
    ''' Esta função lê os contadores de digitalização do equipamento
    ''' </summary>
    ''' <param name="Endereco">O endereço IP do equipamento a ser verificado</param>
    ''' <param name="VerSNMP">A versão do protocolo SNMP a ser usada na comunicação que vai de 1 a 3</param>
    ''' <param name="Comunidade">A comunidade usada para leitura das informações da impressora</param>
    ''' <param name="Revenda">A revenda com a qual o equipamento está relacionado</param>
    ''' <param name="ClienteRevenda">O nome do cliente da revenda com a qual o equipamento está relacionado</param>
    ''' <param name="Atualizacao">A última vez que a leitura do equipamento foi feita</param>
    ''' <param name="SerialNumber">O número de série do equipamento</param>
    ''' <returns>0 em caso de sucesso ou -1 em caso de erro</returns>
    Public Function LexmarkGetScanCounters(ByVal Endereco As String, ByVal VerSNMP As String, ByVal Comunidade As String, ByVal Revenda As String, ByVal ClienteRevenda As String, ByVal Atualizacao As String, ByVal SerialNumber As String) As Integer

        'Declaração das variáveis
        Dim Response As Object
        Dim Target As SnmpSharpNet.IpAddress
        ' Cursor of the GetNext walk; after each request it becomes the OID the agent returned.
        Dim Objecto As String
        Dim TotalCount As Integer

        'Redirecionando o tratamento de erro para as rotinas abaixo...
        Try

            'Definindo o Endereço a ser lido...
            Dim CommunityString As New SnmpSharpNet.OctetString(Comunidade)

            'Definindo os Parâmetros de SNMP
            Dim Parameters As New SnmpSharpNet.AgentParameters(CommunityString)

            'Definindo os parâmetros de pesquisa
            Select Case VerSNMP.ToUpper.Trim
                ' The version text is trimmed and uppercased before matching, so the resource
                ' values must be uppercase. When no case matches, Parameters keeps the version set
                ' by its constructor and Response is only assigned by the first Request.
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Response = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Definindo os parâmetros de acesso SNMP
            Target = New SnmpSharpNet.IpAddress(Endereco)

            'Definindo o destino do parâmetro de pesquisa
            Dim Peer As New SnmpSharpNet.UdpTarget(CType(Target, IPAddress), 161, 2000, 1)

            'Definindo a pesquisa...
            Dim Pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.GetNext)

            'Definindo o objeto de pesquisa...
            Objecto = ResourceStrings.GetString(82562955)
            ' The walk starts at the prefix itself, and GetNext returns the following OID each
            ' time; it stops at the first OID outside the prefix. If the first answer is already
            ' outside, no counter rows are written but the total row still goes out with 0.
            TotalCount = 0

            'Iniciando a pesquisa...
            Do While Objecto.StartsWith(ResourceStrings.GetString(82562955))

                'Adicionando o objeto de pesquisa...
                Pdu.VbList.Add(Objecto)

                'Carregando o retorno...
                Response = Peer.Request(Pdu, Parameters)

                'Testando o retorno...
                If Response.Pdu.VbList(0).Oid.ToString.StartsWith(ResourceStrings.GetString(82562955)) Then

                    'Recebendo o retorno...
                    Dim TempRetorno() As String = Response.Pdu.VbList(0).Oid.ToString.Split("."c)

                    'Recebendo o último ID do objeto de pesquisa
                    Dim ObjectID As String = TempRetorno(TempRetorno.Count - 1)

                    'Redirecionando o tratamento de erro para as rotinas abaixo...
                    Try

                        'Recebendo a informação do equipamento
                        Dim Retorno As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82440447) & ObjectID)
                        ' The value returned by the walk is the counter type, while the count
                        ' itself is read from a second OID built from the same last index. If
                        ' either is not numeric, the conversion throws, the error is logged and
                        ' only this row is skipped; the walk goes on.
                        Dim Tipo As String = LexmarkScanCountersGetType(CInt(Response.Pdu.VbList(0).Value.ToString))

                        'Adicionando o valor ao Informações...
                        _reportLines.Add(String.Format(ResourceStrings.GetString(82562927), Revenda, ClienteRevenda, Atualizacao, SerialNumber, Tipo, Retorno))

                        'Verificando se a soma deve ocorrer
                        If Not Tipo.ToLower.Contains(ResourceStrings.GetString(82413769)) Then
                            ' The report row is added before this sum, so it is written even when
                            ' its value is left out of the total. Types whose lowercased
                            ' description contains the resource text are excluded, and that text
                            ' must be lowercase to ever match. Example: rows of 120 and 30, with
                            ' the second excluded, give a total of 120.
                            TotalCount = TotalCount + Retorno
                        End If

                    Catch ex As Exception

                        'Enviando a mensagem de erro para a trace log...
                        _logger.TraceLog(ResourceStrings.GetString(82562880) & Endereco, ResourceStrings.GetString(82562863) & ex.Message)

                    End Try

                End If

                'Recebendo o retorno...
                Objecto = Response.Pdu.VbList(0).Oid.ToString

                'Limpando a pesquisa
                Pdu.VbList.Clear()

            Loop
            Peer.Close()

            'Adicionando o valor ao Informações...
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562927), Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413649), TotalCount))

            'Retornando o valor
            Return 0

            'Redirecionando o tratamento de erro para as rotinas abaixo...
        Catch ex2 As Exception

            'Enviando a mensagem de erro para a trace log...
            _logger.TraceLog(ResourceStrings.GetString(82562880) & Endereco, ResourceStrings.GetString(82562828) & ex2.Message)

            'Retornando o valor
            Return -1

        End Try
    End Function

    ''' <summary>
    ''' Esta função extrai as informações dos equipamentos e as exibe em modo humano
    ''' </summary>
    ''' <param name="Type">O tipo de contador a ser verificado</param>
    ''' <returns>A descrição dos contadores do scanner</returns>
    Public Function LexmarkScanCountersGetType(ByVal Type As Integer) As String

        'Definindo o valor à funções
        Dim Ours As String = String.Empty

        'Verificando a leitura da informação
        Select Case Type
            ' Codes fall in three groups of seven: 1 to 7, 257 to 263 and 769 to 775, the last two
            ' starting at 256 + 1 and 3 × 256 + 1.
            Case 1

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559204)

            Case 2

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559176)

            Case 3

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559165)

            Case 4

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559141)

            Case 5

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559115)

            Case 6

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559095)

            Case 7

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559069)

            Case 257

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559043)

            Case 258

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559019)

            Case 259

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82558992)

            Case 260

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559484)

            Case 261

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559462)

            Case 262

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559430)

            Case 263

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559392)

            Case 769

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559370)

            Case 770

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559347)

            Case 771

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559321)

            Case 772

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559298)

            Case 773

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559277)

            Case 774

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559242)

            Case 775

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559733)

            ' Any other code keeps its number in the text, so 8 yields the prefix text followed by
            ' 8 and unknown types still show up in the report.
            Case Else

                'Retornando o valor da função
                Ours = ResourceStrings.GetString(82559708) & Type

        End Select

        'Retornando o valor da funçção
        Return Ours

    End Function

    ''' <summary>
    ''' Função que lê as informações SNMP dos suprimentos das impressoras automaticamente...
    ''' </summary>
    ''' <param name="Endereco">O endereço IP da impressora a ser verificado pelo aplicativo</param>
    ''' <param name="Comunidade">A comunidade a ser usada na leitura das informações da impressora</param>
    ''' <param name="VerSNMP">A versão do protocolo SNMP a ser usado na verificação da impressora</param>
    ''' <param name="Modelo">O modelo do equipamento que está sendo verificado</param>
    ''' <param name="DeviceSerial">O número de série do equipamento sendo verificado</param>
    ''' <param name="Leitura">A data da leitura da informação</param>
    ''' <param name="Contador">A contagem de páginas do equipamento que está sendo analizado</param>
    ''' <param name="Revenda">A revenda com a qual o equipamento está associado</param>
    ''' <param name="Cliente">O cliente ao qual o equipamento está associado</param>
    ''' <returns>As informações de níveis de suprimentos referentes ao equipamento verificado</returns>
    Public Function LexmarkSupplyMibReference(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal Leitura As String, ByVal Contador As Integer, ByVal Revenda As String, ByVal Cliente As String) As Boolean

        'Definindo as variáveis
        Dim Response As Object
        Dim Target As SnmpSharpNet.IpAddress
        Dim Objecto As String
        Dim TipoSuprimento As String
        Dim Tipo As String
        Dim NumeroSerial As String
        Dim Corr As String
        ' Holds the returned OID split at the dots; its last part is the index reused to build the
        ' sibling OIDs for this supply.
        Dim INeed As String()
        Dim Disp As Integer
        Dim DataArray As String
        Dim SerialArray As String
        Dim Perc As Integer
        Dim Filtro As Integer

        'Redirecionando o tratamento de erro para as rotinas abaixo...
        Try

            'Definindo o Endereço a ser lido...
            Dim CommunityString As New SnmpSharpNet.OctetString(Comunidade)

            'Definindo os Parâmetros de SNMP
            Dim Parameters As New SnmpSharpNet.AgentParameters(CommunityString)

            'Definindo os parâmetros de pesquisa
            Select Case VerSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Response = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Definindo os parâmetros de acesso SNMP
            Target = New SnmpSharpNet.IpAddress(Endereco)

            'Definindo o destino do parâmetro de pesquisa
            Dim Peer As New SnmpSharpNet.UdpTarget(CType(Target, IPAddress), 161, 2000, 1)

            'Definindo a pesquisa...
            Dim Pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.GetNext)

            'Definindo o objeto de pesquisa...
            Objecto = ResourceStrings.GetString(82559680)

            'Iniciando a pesquisa...
            Do While Objecto.StartsWith(ResourceStrings.GetString(82559680))

                'Definindo a nova pesquisa...
                TipoSuprimento = String.Empty
                Corr = String.Empty
                NumeroSerial = String.Empty
                SerialArray = String.Empty
                Perc = 0
                DataArray = String.Empty

                'Adicionando o objeto de pesquisa...
                Pdu.VbList.Add(Objecto)

                'Carregando o retorno...
                Response = Peer.Request(Pdu, Parameters)

                'Testando o retorno...
                If Response.Pdu.VbList(0).Oid.ToString.StartsWith(ResourceStrings.GetString(82559680)) Then

                    'Recebendo o retorno...
                    INeed = Response.Pdu.VbList(0).Oid.ToString.Split("."c)

                    'Definindo o objeto temporário
                    Tipo = INeed(INeed.Count - 1)

                    'Redirecionando o tratamento de erro para as rotinas abaixo...
                    Try

                        'Recebendo a informação do equipamento
                        DataArray = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559650) & Tipo)
                        ' The type code arrives as text; a non-numeric value makes CInt throw and
                        ' the empty Catch skips this supply with no log entry. Unknown codes come
                        ' back as the fallback text checked next.
                        TipoSuprimento = LexmarkGetSupplyType(CInt(QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559608) & Tipo)))

                        'Verificando o tipo de cartucho
                        If TipoSuprimento.Equals(ResourceStrings.GetString(82559582)) Then
                            ' This only runs when LexmarkGetSupplyType fell through to its Case
                            ' Else, so both places must use the same resource text. The
                            ' description then decides the type; anything not recognised becomes
                            ' empty and the supply is skipped.
                            TipoSuprimento = LexmarkValidSupplyType(DataArray)
                        End If

                        'Verificando se a informação é válida ou não
                        If TipoSuprimento.Trim.Equals(String.Empty) = False Then

                            'Lendo as informações das cores
                            Corr = LexmarkGetSupplyColor(QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559564) & Tipo))

                            'Verificando se precisa ou não receber as demais informações da impressora
                            If Corr.Trim.Equals(String.Empty) = False Then

                                'Carregando as informações de número de série
                                NumeroSerial = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559522) & Tipo).Trim
                                ' NumeroSerial and SerialArray are read from the same OID, so both
                                ' columns of the detail row receive the same value.
                                SerialArray = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559522) & Tipo).Trim
                                Filtro = CInt(QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559992) & Tipo))
                                Disp = CInt(QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82559953) & Tipo))

                                'Verificando o porcentual
                                If Not Disp < 0 Then
                                    If Disp > 0 Then
                                        ' Percentage left is Disp over Filtro times 100, using
                                        ' floating division and CInt rounding. Example: Disp 30
                                        ' and Filtro 120 give 25; Disp 1 and Filtro 3 give 33.33,
                                        ' stored as 33. A Filtro of zero makes the division
                                        ' infinite, CInt throws, and the empty Catch drops this
                                        ' supply without a row.
                                        Perc = CInt(Disp / Filtro * 100)
                                    Else
                                        ' A reading of zero is stored as 0 without dividing, so
                                        ' Filtro is not used in this case.
                                        Perc = 0
                                    End If
                                Else
                                    ' Negative readings are copied into the percentage unchanged,
                                    ' so they reach both the detail row and SaveSupplyLevel
                                    ' as negative numbers.
                                    Perc = Disp
                                End If

                                'Organizando as informações do equipamento
                                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & Leitura & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & DataArray & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82438990) & SerialArray & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & Perc & ResourceStrings.GetString(82438990) & Corr)

                                'Registrando os dados do suprimento...
                                SaveSupplyLevel(Revenda, Cliente, Leitura, Modelo, ResourceStrings.GetString(82439669), DeviceSerial, TipoSuprimento, Corr, DataArray, Contador, NumeroSerial, Perc)

                            End If

                        End If

                        'Fechando o Try/Catch
                    Catch
                    End Try

                End If

                'Recebendo o retorno...
                Objecto = Response.Pdu.VbList(0).Oid.ToString

                'Limpando a pesquisa
                Pdu.VbList.Clear()

            Loop
            Peer.Close()

            'Redirecionando o tratamento de erro para as rotinas abaixo...
        Catch

        End Try

        ' Every exception above is swallowed, so the result is True whether the walk finished,
        ' stopped early or never started.
        Return True

    End Function

    ''' <summary>
    ''' Esta função lê as informações sobre o tipo de suprimentos das impressoras SNMP
    ''' </summary>
    ''' <param name="Type">O código da referência SNMP para o tipo de produto</param>
    ''' <returns>A informação de qual tipo de produto se trata</returns>
    Public Function LexmarkGetSupplyType(ByVal Type As Integer) As String

        'Definindo o valor da variável
        Dim Supply As String = String.Empty

        'Selecionando a informação a ser retornada
        Select Case Type

            ' Only codes 3 and 6 to 10 are mapped; 1, 2, 4, 5 and any other value get the fallback
            ' text, which LexmarkSupplyMibReference treats as a cue to check the description.
            Case 3

                'Retornando o valor da função
                Supply = _dh.Ink_Cartridge

            Case 6

                'Retornando o valor da função
                Supply = _dh.Toner

            Case 7

                'Retornando o valor da função
                Supply = _dh.Drum_Photoconductor

            Case 8

                'Retornando o valor da função
                Supply = _dh.TransferModule

            Case 9

                'Retornando o valor da função
                Supply = _dh.Fuser

            Case 10

                'Retornando o valor da função
                Supply = _dh.Waste_Toner

            Case Else

                'Retornando o valor da função
                Supply = ResourceStrings.GetString(82559582)

        End Select

        'Retornando o valor da função
        Return Supply

    End Function

    ''' <summary>
    ''' Esta função corrige as descrições erradas dos cartuchos das impressoras
    ''' </summary>
    ''' <param name="SupplyDescr">A descrição do Suprimento a ser corrigida</param>
    ''' <returns>A descrição do suprimento já corrigido para uso padrão no aplicativo</returns>
    Public Function LexmarkValidSupplyType(ByVal SupplyDescr As String) As String

        'Definindo o valor da variável
        Dim Supply As String = String.Empty

        'Corrigindo a descrição do equipamento
        Select Case SupplyDescr

            ' The whole description must equal the resource text; partial matches return empty.
            Case ResourceStrings.GetString(82397788)
                Supply = _dh.Maintenance_Kit

            Case Else
                Supply = String.Empty

        End Select

        'Retornando o valor da variável
        Return Supply

    End Function

    ''' <summary>
    ''' The colour text is lowercased before matching, so every case text must be lowercase. An
    ''' unmatched colour returns empty, and the caller then writes no row for that supply.
    ''' </summary>
    Public Function LexmarkGetSupplyColor(ByVal SupplyColor As String) As String

        'Definindo as variáveis
        Dim Ours As String

        'Definindo o valor à função
        Ours = String.Empty

        'Selecionando a informação a ser retornado...
        Select Case SupplyColor.ToLower
            Case ResourceStrings.GetString(82550473)

                'Retornando o valor da função
                Ours = _dh.Color_Na

            Case ResourceStrings.GetString(82559926)

                'Retornando o valor da função
                Ours = _dh.Color_White

            Case ResourceStrings.GetString(82559906)

                'Retornando o valor da função
                Ours = _dh.Color_Red

            Case ResourceStrings.GetString(82559900)

                'Retornando o valor da função
                Ours = _dh.Color_Green

            Case ResourceStrings.GetString(82559880)

                'Retornando o valor da função
                Ours = _dh.Color_Blue

            Case ResourceStrings.GetString(82351295)

                'Retornando o valor da função
                Ours = _dh.Color_Cyan

            Case ResourceStrings.GetString(82351272)

                'Retornando o valor da função
                Ours = _dh.Color_Magenta

            Case ResourceStrings.GetString(82351270)

                'Retornando o valor da função
                Ours = _dh.Color_Yellow

            Case ResourceStrings.GetString(82352288)

                'Retornando o valor da função
                Ours = _dh.Color_Black

            Case Else

                'Retornando o valor da função
                Ours = String.Empty

        End Select

        'Retornando o valor da função
        Return Ours

    End Function

    ''' <summary>
    ''' The bytes are decoded with a fixed encoding from the resources instead of letting the XML
    ''' parser detect it, and leading characters matched by the pattern are removed before Parse.
    ''' Returns Nothing when the report element is missing or anything throws; when the element is
    ''' missing the file is kept.
    ''' </summary>
    Public Function LerResumoXmlBrother(ByVal caminhoXml As String) As PrinterUsbReport

        'Redirecionando o tratamento de erro para as rotinas abaixo...
        Try

            ' Ler o conteúdo do arquivo em bytes
            Dim conteudoBytes As Byte() = System.IO.File.ReadAllBytes(caminhoXml)

            ' Converter os bytes para string com a codificação do arquivo
            Dim conteudoXml As String = Encoding.GetEncoding(ResourceStrings.GetString(82559877)).GetString(conteudoBytes)

            ' Remover qualquer BOM ou caractere inválido no início
            conteudoXml = Regex.Replace(conteudoXml, ResourceStrings.GetString(82559860), String.Empty)

            ' Carregar o conteúdo XML processado
            Dim documento As XDocument = XDocument.Parse(conteudoXml)

            ' Namespace XML
            Dim ns As XNamespace = ResourceStrings.GetString(82559802)

            ' Buscar o nó com todas as informações do PrintReportFor USB
            Dim reportNode As XElement = documento.Descendants(ns + ResourceStrings.GetString(82559747)).FirstOrDefault

            ' Verificar se o reportNode foi encontrado
            If reportNode Is Nothing Then

                ' Retornar null se o nó não for encontrado
                Return Nothing

            End If

            ' Obter informações do Printer
            Dim modelName As String = reportNode.Element(ns + ResourceStrings.GetString(82560232))?.Element(ns + ResourceStrings.GetString(82560219))?.Value
            ' Each ?. step yields Nothing when an element is missing, so absent data arrives as
            ' Nothing rather than throwing here. A missing model or serial still makes Trim throw
            ' while the result is built, after the file has been deleted, and Nothing is returned.
            Dim serialNumber As String = reportNode.Element(ns + ResourceStrings.GetString(82560232))?.Element(ns + ResourceStrings.GetString(82374601))?.Value

            ' Obter informações do TotalPageCounterPage
            Dim TotalPages As String = reportNode.Element(ns + ResourceStrings.GetString(82560203))?.Element(ns + ResourceStrings.GetString(82560188))?.Element(ns + ResourceStrings.GetString(82554521))?.Element(ns + ResourceStrings.GetString(82385108))?.Value
            ' Counters that are missing, empty, not numeric or beyond Integer range become 0 in
            ' the result.
            Dim ColorPages As String = reportNode.Element(ns + ResourceStrings.GetString(82560203))?.Element(ns + ResourceStrings.GetString(82560188))?.Element(ns + ResourceStrings.GetString(82554521))?.Element(ns + ResourceStrings.GetString(82560160))?.Value
            Dim MonochromePages As String = reportNode.Element(ns + ResourceStrings.GetString(82560203))?.Element(ns + ResourceStrings.GetString(82560188))?.Element(ns + ResourceStrings.GetString(82554521))?.Element(ns + ResourceStrings.GetString(82560156))?.Value

            ' Obter informações do ScanPages, agindo da forma convencional pois na Brother tudo está em uma única subestrutura
            Dim ScanPageCounters As XElement = reportNode.Element(ns + ResourceStrings.GetString(82560203))?.Element(ns + ResourceStrings.GetString(82560143))

            ' Obter as informações da seção `ScanPageCounters`
            Dim scannedTotalStr As String = ScanPageCounters?.Element(ns + ResourceStrings.GetString(82385108))?.Value
            ' The scan section is looked up once; if it is absent, all four scan counts become 0.
            Dim scannedADFSXStr As String = ScanPageCounters?.Element(ns + ResourceStrings.GetString(82560112))?.Value
            Dim scannedADFDXStr As String = ScanPageCounters?.Element(ns + ResourceStrings.GetString(82560108))?.Value
            Dim scannedFlatbedStr As String = ScanPageCounters?.Element(ns + ResourceStrings.GetString(82560088))?.Value

            ' Excluir o arquivo original para evitar erros
            System.IO.File.Delete(caminhoXml)

            ' Preencher e retornar a classe PrinterUsbReport
            Return New PrinterUsbReport With {
                .ModelName = modelName.Trim, ' Nome do Modelo
                .SerialNumber = serialNumber.Trim, ' Número de série
                .TotalPages = If(Integer.TryParse(TotalPages, Nothing), CInt(TotalPages), 0), ' Total de páginas
                .ColorPages = If(Integer.TryParse(ColorPages, Nothing), CInt(ColorPages), 0), ' Páginas coloridas
                .MonochromePages = If(Integer.TryParse(MonochromePages, Nothing), CInt(MonochromePages), 0), ' Páginas monocromáticas
                .ScannedTotal = If(Integer.TryParse(scannedTotalStr, Nothing), CInt(scannedTotalStr), 0), ' Total de imagens digitalizadas
                .ScannedADFSX = If(Integer.TryParse(scannedADFSXStr, Nothing), CInt(scannedADFSXStr), 0), ' Imagens - custom 1 (ADF/SX)
                .ScannedADFDX = If(Integer.TryParse(scannedADFDXStr, Nothing), CInt(scannedADFDXStr), 0), ' Imagens - custom 2 (ADF/DX)
                .ScannedFlatbed = If(Integer.TryParse(scannedFlatbedStr, Nothing), CInt(scannedFlatbedStr), 0) ' Imagens - custom 3 (Flatbed)
            }

        Catch ex As Exception

            ' Logar ou tratar o erro
            _logger.TraceLog(ResourceStrings.GetString(82560086), ResourceStrings.GetString(82558565) & ex.Message)

            ' Retornar null em caso de erro
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing on any failure; the file is deleted only after model, serial and total pages
    ''' were all read, so a failed read leaves it in place.
    ''' </summary>
    Public Function LerInformacoesHPini(ByVal caminhoArquivo As String) As PrinterUsbReport

        'Redirecionando o tratamento de erro para as rotinas abaixo...
        Try

            ' Estrutura para armazenar seções e valores
            Dim sections As New Dictionary(Of String, Dictionary(Of String, String))()
            ' Stays empty until the first header, so key lines above any section are ignored.
            Dim currentSection As String = String.Empty

            ' Ler as linhas do arquivo INI
            For Each line As String In File.ReadLines(caminhoArquivo)

                ' Trimming lets indented headers and keys be recognised.
                Dim trimmedLine As String = line.Trim()

                ' Verificar se é uma seção
                If trimmedLine.StartsWith(ResourceStrings.GetString(82560018)) AndAlso trimmedLine.EndsWith(ResourceStrings.GetString(82374325)) Then

                    ' Remove os colchetes e define como seção atual
                    currentSection = trimmedLine.Trim("["c, "]"c)

                    ' Trim strips every leading and trailing bracket, so [[x]] becomes x. A
                    ' repeated header reuses the existing section, so its keys merge and later
                    ' values overwrite earlier ones. Key names are compared ignoring case; section
                    ' names are not.
                    If Not sections.ContainsKey(currentSection) Then

                        ' Adicionar nova seção
                        sections(currentSection) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

                    End If

                ElseIf trimmedLine.Contains(ResourceStrings.GetString(82355566)) AndAlso Not String.IsNullOrWhiteSpace(currentSection) Then

                    ' Processar chave=valor
                    Dim parts As String() = trimmedLine.Split(New Char() {"="c}, 2)
                    ' The split stops at the first '=', so a value may itself contain '='; a=b=c
                    ' gives key a and value b=c.
                    Dim key As String = parts(0).Trim()
                    Dim value As String = parts(1).Trim()
                    sections(currentSection)(key) = value

                End If

            Next

            ' A missing section or key throws KeyNotFoundException and a non-numeric total makes
            ' Integer.Parse throw; both land in the Catch, which logs and returns Nothing.
            Dim usbReportInstance As New PrinterUsbReport With {
                .ModelName = sections(ResourceStrings.GetString(82560010))(ResourceStrings.GetString(82560501)), ' Nome do Modelo
                .SerialNumber = sections(ResourceStrings.GetString(82560010))(ResourceStrings.GetString(82551875)), ' Número de série
                .TotalPages = Integer.Parse(sections(ResourceStrings.GetString(82560487))(ResourceStrings.GetString(82551853)))
            }

            ' Excluir o arquivo original para evitar erros
            System.IO.File.Delete(caminhoArquivo)

            ' Obter informações de uma impressora
            Return usbReportInstance

            'Redirecionando o tratamento de erro para as rotinas abaixo...
        Catch ex As Exception

            ' Logar ou tratar o erro
            _logger.TraceLog(ResourceStrings.GetString(82560470), ex.Message)

            ' Retornar null em caso de erro
            Dim nullRecord As New PrinterUsbReport

            ' Retornando o valor vazio à função
            Return Nothing

        End Try

    End Function

End Class
