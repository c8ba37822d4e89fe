' Gathers printer and host information for a reporting tool. InfoLibrary rebuilds and sorts the
' shared ModelosValidados list. DeviceAlerts walks three SNMP columns on a device with repeated
' GetNext requests and fills Events_DT with one row per step. WriteReportFile makes sure its
' folders exist, writes an XML description of this machine (drawing on GetServerIP,
' GetServerDomain and GetUUID), encrypts it with FileCrypto and removes the plain copy. SoNumeros
' and ParseNumberFromBytes turn device text into integers, and most failures are logged through
' _logger or _errorLog instead of being thrown to the caller.
Option Strict Off
Imports System.Xml
Imports System.Text
Imports TorneRo.Resources.Library

Partial Public Class GetData


    ''' <summary>
    ''' Rebuilds ModelosValidados from resource strings, one Add per entry, and sorts it. Because it
    ''' starts with Clear, calling it again replaces the list rather than growing it. Entries are
    ''' fetched through ResourceStrings at call time, so the resource library must be loaded before
    ''' this runs.
    ''' </summary>
    Public Sub InfoLibrary()

       ' Emptying first makes the method idempotent: two calls in a row leave the same contents as
       ' one.
       ModelosValidados.Clear()
       ModelosValidados.Add(ResourceStrings.GetString(82412928))
       ModelosValidados.Add(ResourceStrings.GetString(82412907))
       ModelosValidados.Add(ResourceStrings.GetString(82412885))
       ModelosValidados.Add(ResourceStrings.GetString(82412850))
       ModelosValidados.Add(ResourceStrings.GetString(82412828))
       ModelosValidados.Add(ResourceStrings.GetString(82413269))
       ModelosValidados.Add(ResourceStrings.GetString(82413227))
       ModelosValidados.Add(ResourceStrings.GetString(82413192))
       ModelosValidados.Add(ResourceStrings.GetString(82413171))
       ModelosValidados.Add(ResourceStrings.GetString(82413146))
       ModelosValidados.Add(ResourceStrings.GetString(82413115))
       ModelosValidados.Add(ResourceStrings.GetString(82426206))
       ModelosValidados.Add(ResourceStrings.GetString(82547110))
       ModelosValidados.Add(ResourceStrings.GetString(82413540))
       ModelosValidados.Add(ResourceStrings.GetString(82413511))
       ModelosValidados.Add(ResourceStrings.GetString(82413487))
       ModelosValidados.Add(ResourceStrings.GetString(82413452))
       ModelosValidados.Add(ResourceStrings.GetString(82547077))
       ModelosValidados.Add(ResourceStrings.GetString(82413387))
       ModelosValidados.Add(ResourceStrings.GetString(82413362))
       ModelosValidados.Add(ResourceStrings.GetString(82417735))
       ModelosValidados.Add(ResourceStrings.GetString(82413343))
       ModelosValidados.Add(ResourceStrings.GetString(82360800))
       ModelosValidados.Add(ResourceStrings.GetString(82417865))
       ModelosValidados.Add(ResourceStrings.GetString(82417839))
       ModelosValidados.Add(ResourceStrings.GetString(82547047))
       ModelosValidados.Add(ResourceStrings.GetString(82417797))
       ModelosValidados.Add(ResourceStrings.GetString(82417697))
       ModelosValidados.Add(ResourceStrings.GetString(82418024))
       ModelosValidados.Add(ResourceStrings.GetString(82418007))
       ModelosValidados.Add(ResourceStrings.GetString(82417904))
       ModelosValidados.Add(ResourceStrings.GetString(82547010))
       ModelosValidados.Add(ResourceStrings.GetString(82417922))
       ModelosValidados.Add(ResourceStrings.GetString(82546977))
       ModelosValidados.Add(ResourceStrings.GetString(82418264))
       ModelosValidados.Add(ResourceStrings.GetString(82418244))
       ModelosValidados.Add(ResourceStrings.GetString(82418215))
       ModelosValidados.Add(ResourceStrings.GetString(82546948))
       ModelosValidados.Add(ResourceStrings.GetString(82547426))
       ModelosValidados.Add(ResourceStrings.GetString(82547395))
       ModelosValidados.Add(ResourceStrings.GetString(82547374))
       ModelosValidados.Add(ResourceStrings.GetString(82418182))
       ModelosValidados.Add(ResourceStrings.GetString(82418670))
       ModelosValidados.Add(ResourceStrings.GetString(82418375))
       ModelosValidados.Add(ResourceStrings.GetString(82418619))
       ModelosValidados.Add(ResourceStrings.GetString(82418593))
       ModelosValidados.Add(ResourceStrings.GetString(82418518))
       ModelosValidados.Add(ResourceStrings.GetString(82547337))
       ModelosValidados.Add(ResourceStrings.GetString(82418328))
       ModelosValidados.Add(ResourceStrings.GetString(82418300))
       ModelosValidados.Add(ResourceStrings.GetString(82547324))
       ModelosValidados.Add(ResourceStrings.GetString(82418463))
       ModelosValidados.Add(ResourceStrings.GetString(82418942))
       ModelosValidados.Add(ResourceStrings.GetString(82547303))
       ModelosValidados.Add(ResourceStrings.GetString(82418864))
       ModelosValidados.Add(ResourceStrings.GetString(82420052))
       ModelosValidados.Add(ResourceStrings.GetString(82418833))
       ModelosValidados.Add(ResourceStrings.GetString(82418808))
       ModelosValidados.Add(ResourceStrings.GetString(82418799))
       ModelosValidados.Add(ResourceStrings.GetString(82418775))
       ModelosValidados.Add(ResourceStrings.GetString(82418750))
       ModelosValidados.Add(ResourceStrings.GetString(82433672))
       ModelosValidados.Add(ResourceStrings.GetString(82418713))
       ModelosValidados.Add(ResourceStrings.GetString(82418694))
       ModelosValidados.Add(ResourceStrings.GetString(82419178))
       ModelosValidados.Add(ResourceStrings.GetString(82419151))
       ModelosValidados.Add(ResourceStrings.GetString(82419112))
       ModelosValidados.Add(ResourceStrings.GetString(82419092))
       ModelosValidados.Add(ResourceStrings.GetString(82419071))
       ModelosValidados.Add(ResourceStrings.GetString(82419033))
       ModelosValidados.Add(ResourceStrings.GetString(82419006))
       ModelosValidados.Add(ResourceStrings.GetString(82418969))
       ModelosValidados.Add(ResourceStrings.GetString(82418944))
       ModelosValidados.Add(ResourceStrings.GetString(82419435))
       ModelosValidados.Add(ResourceStrings.GetString(82419413))
       ModelosValidados.Add(ResourceStrings.GetString(82419388))
       ModelosValidados.Add(ResourceStrings.GetString(82547277))
       ModelosValidados.Add(ResourceStrings.GetString(82361237))
       ModelosValidados.Add(ResourceStrings.GetString(82419337))
       ModelosValidados.Add(ResourceStrings.GetString(82547245))
       ModelosValidados.Add(ResourceStrings.GetString(82419284))
       ModelosValidados.Add(ResourceStrings.GetString(82433660))
       ModelosValidados.Add(ResourceStrings.GetString(82547218))
       ModelosValidados.Add(ResourceStrings.GetString(82424846))
       ModelosValidados.Add(ResourceStrings.GetString(82547206))
       ModelosValidados.Add(ResourceStrings.GetString(82547702))
       ModelosValidados.Add(ResourceStrings.GetString(82419208))
       ModelosValidados.Add(ResourceStrings.GetString(82547687))
       ModelosValidados.Add(ResourceStrings.GetString(82419682))
       ModelosValidados.Add(ResourceStrings.GetString(82419647))
       ModelosValidados.Add(ResourceStrings.GetString(82419610))
       ModelosValidados.Add(ResourceStrings.GetString(82419578))
       ModelosValidados.Add(ResourceStrings.GetString(82419554))
       ModelosValidados.Add(ResourceStrings.GetString(82419521))
       ModelosValidados.Add(ResourceStrings.GetString(82547656))
       ModelosValidados.Add(ResourceStrings.GetString(82547633))
       ModelosValidados.Add(ResourceStrings.GetString(82415858))
       ModelosValidados.Add(ResourceStrings.GetString(82415836))
       ModelosValidados.Add(ResourceStrings.GetString(82415803))
       ModelosValidados.Add(ResourceStrings.GetString(82415783))
       ModelosValidados.Add(ResourceStrings.GetString(82415745))
       ModelosValidados.Add(ResourceStrings.GetString(82415722))
       ModelosValidados.Add(ResourceStrings.GetString(82415696))
       ModelosValidados.Add(ResourceStrings.GetString(82415617))
       ModelosValidados.Add(ResourceStrings.GetString(82360219))
       ModelosValidados.Add(ResourceStrings.GetString(82360199))
       ModelosValidados.Add(ResourceStrings.GetString(82360393))
       ModelosValidados.Add(ResourceStrings.GetString(82416009))
       ModelosValidados.Add(ResourceStrings.GetString(82416037))
       ModelosValidados.Add(ResourceStrings.GetString(82415996))
       ModelosValidados.Add(ResourceStrings.GetString(82419578))
       ModelosValidados.Add(ResourceStrings.GetString(82433544))
       ModelosValidados.Add(ResourceStrings.GetString(82433597))
       ModelosValidados.Add(ResourceStrings.GetString(82416332))
       ModelosValidados.Add(ResourceStrings.GetString(82434045))
       ModelosValidados.Add(ResourceStrings.GetString(82360369))
       ModelosValidados.Add(ResourceStrings.GetString(82416301))
       ModelosValidados.Add(ResourceStrings.GetString(82547623))
       ModelosValidados.Add(ResourceStrings.GetString(82547586))
       ModelosValidados.Add(ResourceStrings.GetString(82547566))
       ModelosValidados.Add(ResourceStrings.GetString(82434007))
       ModelosValidados.Add(ResourceStrings.GetString(82433981))
       ModelosValidados.Add(ResourceStrings.GetString(82433571))
       ModelosValidados.Add(ResourceStrings.GetString(82417752))
       ModelosValidados.Add(ResourceStrings.GetString(82434016))
       ModelosValidados.Add(ResourceStrings.GetString(82433955))
       ModelosValidados.Add(ResourceStrings.GetString(82416264))
       ModelosValidados.Add(ResourceStrings.GetString(82416238))
       ModelosValidados.Add(ResourceStrings.GetString(82547533))
       ModelosValidados.Add(ResourceStrings.GetString(82416136))
       ModelosValidados.Add(ResourceStrings.GetString(82416171))
       ModelosValidados.Add(ResourceStrings.GetString(82433943))

       ' Sorting at the end means the order of the Add calls above has no effect on the final
       ' order. Adding or removing an entry anywhere in the block is enough.
       ModelosValidados.Sort()

   End Sub
    ''' <summary>
    ''' Polls a device over SNMP using the community string and version text given. It walks three
    ''' OID columns in step with GetNext requests, each reply supplying the starting points for the
    ''' next request. Each row it reads is traced and appended to Events_DT. Any failure, from an
    ''' unrecognized version to a timeout, ends in the Catch block, and the method returns normally.
    ''' </summary>
    Public Sub DeviceAlerts(ByVal endereco As String, ByVal comunidade As String, ByVal VerSNMP As String)
       Try
           Dim pkt As Object
           Dim community As New SnmpSharpNet.OctetString(comunidade)
           Dim param As New SnmpSharpNet.AgentParameters(community)
           ' The version text is upper-cased and trimmed before matching, so " v2c " and "V2C"
           ' match the same case if that is the resource text. The chosen version is stored in
           ' param, which every later Request uses.
           Select Case VerSNMP.ToUpper.Trim
               Case ResourceStrings.GetString(82414588)
                   param.Version = SnmpSharpNet.SnmpVersion.Ver1
                   pkt = New SnmpSharpNet.SnmpV1Packet
               Case ResourceStrings.GetString(82414568)
                   param.Version = SnmpSharpNet.SnmpVersion.Ver2
                   pkt = New SnmpSharpNet.SnmpV2Packet
               Case ResourceStrings.GetString(82414564)
                   param.Version = SnmpSharpNet.SnmpVersion.Ver3
                   pkt = New SnmpSharpNet.SnmpV3Packet
           End Select

           Dim obj As New SnmpSharpNet.IpAddress(endereco)
           ' SnmpSharpNet's UdpTarget takes the peer, the port (161, the standard SNMP agent
           ' port), a timeout in milliseconds (2000) and a retry count (1). An unresponsive device
           ' therefore fails after two tries of about two seconds each.
           Dim target As New SnmpSharpNet.UdpTarget(CType(obj, Net.IPAddress), 161, 2000, 1)
           ' A GetNext request with three starting OIDs returns, for each one, the next OID in the
           ' agent's tree and its value. Sending the returned OIDs back moves all three columns
           ' forward one row together.
           Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.GetNext)
           pdu.VbList.Add(ResourceStrings.GetString(82544552))
           pdu.VbList.Add(ResourceStrings.GetString(82544521))
           pdu.VbList.Add(ResourceStrings.GetString(82544502))
           ' If this first request throws, control jumps to the Catch block before Events_DT is
           ' cleared, so the previous results stay in place.
           pkt = target.Request(pdu, param)

           ' Events_DT is emptied only after the first reply has arrived. From here on it holds
           ' rows from this device alone.
           Events_DT.Clear()
           ' err is seeded with the same marker text the loop tests for, so the body runs at least
           ' once on the first reply.
           Dim err As String = ResourceStrings.GetString(82547496)
           ' The loop continues while the identifier taken from binding 0 of the last recorded
           ' reply still contains the marker. Because err is read from the reply just recorded,
           ' the first row whose identifier lacks the marker is still added. One more request is
           ' then sent before the test ends the loop, and its reply is not read.
           Do While err.Contains(ResourceStrings.GetString(82547496))
               ' The trace line and the Events_DT row have the same layout. Bindings 0 and 1 are
               ' joined by a separator. Binding 2 is passed through HexToString, and every comma
               ' in its result becomes a space.
               _logger.TraceLog(ResourceStrings.GetString(82543770), CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82438990) & HexToString(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()).Replace(","c, " "c))
               Events_DT.Add(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82438990) & CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString & ResourceStrings.GetString(82438990) & HexToString(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()).Replace(","c, " "c))
               ' err takes a different property of binding 0 than the one written to the row. That
               ' same property of each binding also seeds the next request below.
               err = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82415270), CallType.Get).ToString
               ' Calls a method, named by a resource string, on a member reached through the
               ' packet. Its result is discarded.
               CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82547478), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get), ResourceStrings.GetString(82547456), CallType.Method)

               ' A fresh PDU is built each round from the three identifiers of the current reply.
               ' Reusing the old PDU would resend the previous starting points and read the same
               ' rows again.
               pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.GetNext)
               pdu.VbList.Add(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82415270), CallType.Get).ToString)
               pdu.VbList.Add(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82415270), CallType.Get).ToString)
               pdu.VbList.Add(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82415270), CallType.Get).ToString)
               pkt = target.Request(pdu, param)
           Loop
           target.Close()

       Catch ErrMsg As Exception
           ' Only the exception message is traced; the stack trace and the failing step are not
           ' recorded.
           _logger.TraceLog(ResourceStrings.GetString(82543770), ErrMsg.Message)
       End Try

   End Sub

    ''' <summary>
    ''' Writes an XML report describing this machine, keyed by Cabecalho and pl, then stores only an
    ''' encrypted copy. Folder creation is attempted first, and its failures are logged without
    ''' stopping the rest. When Cabecalho equals a particular resource string, no report is written
    ''' at all.
    ''' </summary>
    Private Sub WriteReportFile(ByVal Cabecalho As String, ByVal pl As String)
       Dim Dir As Boolean
       Dim writer As XmlTextWriter
       Dim fn As String
       Try
           ' Three folders under the application directory are checked and created one after
           ' another. If one creation throws, the folders after it in this Try block are skipped,
           ' but the report is still attempted.
           Dir = IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82412319))
           If Dir.Equals(False) = True Then
               IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82412319))
           End If

           Dir = IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82543791))
           If Dir.Equals(False) = True Then
               IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82543791))
           End If

           Dir = IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82412323))
           If Dir.Equals(False) = True Then
               IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82412323))
           End If

       Catch ex As Exception
           _logger.TraceLog(ResourceStrings.GetString(82543770), ResourceStrings.GetString(82547964) & ex.Message)
       End Try

       ' The file is written only when Cabecalho differs from this resource string; otherwise the
       ' method ends after preparing the folders.
       If Cabecalho <> ResourceStrings.GetString(82544118) Then
           Try

               Dim FVI As FileVersionInfo
               ' FileVersionInfo.GetVersionInfo throws FileNotFoundException when the file is
               ' absent. That sends control to the outer Catch, and no report is written.
               FVI = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82547900))

               ' The file name is built from Cabecalho, pl, the computer name and a timestamp,
               ' with the same separator text between each part.
               Dim str As String = Cabecalho & ResourceStrings.GetString(82413855) & pl & ResourceStrings.GetString(82413855) & My.Computer.Name & ResourceStrings.GetString(82413855) & Format(Date.Now, ResourceStrings.GetString(82547857))


               ' The whole composed name is upper-cased, so a Cabecalho of "abc" appears as "ABC"
               ' in the file name. The header element inside the XML keeps its original case.
               fn = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82547854) & str.ToUpper & ResourceStrings.GetString(82414409)

               ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8. An existing file
               ' at the same path is overwritten.
               writer = New XmlTextWriter(fn, Nothing)

               writer.WriteStartDocument()

               ' Write nodes.
               writer.Formatting = Formatting.Indented

               ' The root element holds nine child elements in a fixed order: header, pl,
               ' timestamp, computer name, OS name, IPv4 address, domain, file version and UUID.
               ' Code reading the file may rely on this layout.
               writer.WriteStartElement(ResourceStrings.GetString(82547829))
               writer.WriteElementString(ResourceStrings.GetString(82414336), Cabecalho)
               writer.WriteElementString(ResourceStrings.GetString(82414846), pl)
               writer.WriteElementString(ResourceStrings.GetString(82414792), Format(Date.Now, ResourceStrings.GetString(82413824)))
               writer.WriteElementString(ResourceStrings.GetString(82391635), My.Computer.Name.Trim)
               writer.WriteElementString(ResourceStrings.GetString(82362374), My.Computer.Info.OSFullName.Trim)
               ' GetServerIP returns an empty string when no IPv4 address is found. The element is
               ' still written, just empty.
               writer.WriteElementString(ResourceStrings.GetString(82547823), GetServerIP())
               writer.WriteElementString(ResourceStrings.GetString(82547814), GetServerDomain())
               writer.WriteElementString(ResourceStrings.GetString(82547797), FVI.FileVersion)
               writer.WriteElementString(ResourceStrings.GetString(82547779), GetUUID())

               ' Write the close tag for the root element.
               writer.WriteEndElement()

               ' Write the XML to file and close the writer.
               writer.Close()

               Try
                   ' The encrypted copy goes to another folder under the application directory,
                   ' with the same base name and a different extension. The plain file is deleted
                   ' only after EncryptFile returns. If encryption throws, the readable XML stays
                   ' on disk and the failure is logged.
                   FileCrypto.EncryptFile(fn, My.Application.Info.DirectoryPath & ResourceStrings.GetString(82544360) & IO.Path.GetFileNameWithoutExtension(fn) & ResourceStrings.GetString(82543651), ResourceStrings.GetString(82544347))
                   IO.File.Delete(fn)

               Catch ex As Exception
                   ' Each error entry is framed by marker lines and timestamped detail lines in
                   ' _errorLog. GravaLogError is then called once the entry is complete.
                   _errorLog.Add(ResourceStrings.GetString(82547772))
                   _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82548206))
                   _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IO.Path.GetFileNameWithoutExtension(fn))
                   _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                   _errorLog.Add(ResourceStrings.GetString(82438662))
                   GravaLogError()
               End Try

           Catch ex As Exception
               _errorLog.Add(ResourceStrings.GetString(82438662))
               _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82548116))
               _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
               _errorLog.Add(ResourceStrings.GetString(82438662))
               GravaLogError()
           End Try

       End If

   End Sub
    ''' <summary>
    ''' Returns the machine's DNS domain as reported by IPGlobalProperties. When that domain is
    ''' empty, it falls back to the computer name, so the result is never an empty string unless
    ''' both are.
    ''' </summary>
    Public Function GetServerDomain() As String

       Dim strHostName As String = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.DomainName.ToString
       If strHostName.Equals(String.Empty) = True Then
           strHostName = My.Computer.Name
       End If

       Return strHostName

   End Function

    ''' <summary>
    ''' Returns the first IPv4 address in the DNS entry for this host's name, skipping IPv6 entries.
    ''' The order depends on the resolver. A lookup failure, or a host with only IPv6 addresses,
    ''' yields an empty string.
    ''' </summary>
    Public Function GetServerIP() As String

       Dim Localhost As String = String.Empty

       Try
           Dim Hostip() As System.Net.IPAddress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList

           For i As Integer = 0 To Hostip.Length - 1

               If Hostip(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then

                   Localhost = Hostip(i).ToString
                   Exit For
               End If
           Next

       Catch ex As Exception
           Localhost = String.Empty
       End Try

       Return Localhost

   End Function

    ''' <summary>
    ''' Keeps only the characters that Char.IsDigit accepts and converts the result with CInt. For
    ''' example, "A12-3b" gives "123" and then 123, and "-5" gives 5 because the sign is dropped.
    ''' Input with no digits makes CInt("") throw. More digits than Int32 can hold raise an
    ''' overflow.
    ''' </summary>
    Public Function SoNumeros(ByVal Valor As String) As Integer
       Return CInt(String.Concat(Valor.Where(Function(c As Char) Char.IsDigit(c))))
   End Function

    ''' <summary>
    ''' Holds the hex text so that ReadHexByte can be passed as a method group to Select, which
    ''' supplies only the index.
    ''' </summary>
    Private Class ConvertState
       Public _hexText As String

       Public Function ReadHexByte(ByVal index As Integer) As Byte
           ' Parses two characters starting at index as base 16; for example, "3F" at index 0
           ' gives 63. Text of odd length fails at its last index because Substring runs past the
           ' end.
           Return CByte(Convert.ToInt32(_hexText.Substring(index, 2), 16))
       End Function
   End Class

    ''' <summary>
    ''' Turns hex text holding a big-endian IEEE float into an integer. First a resource-defined
    ''' string is removed from the input, then each pair of hex characters becomes one byte. Four
    ''' bytes are read as a Single, eight as a Double, and any other count returns 0. Parse or
    ''' conversion errors are caught, and 0 is returned for them too.
    ''' </summary>
    Private Function ParseNumberFromBytes(ByVal por As String) As Integer
       Dim bit As New ConvertState
       Dim output As Integer
       Dim temp As Integer = 0
       bit._hexText = por.Replace(ResourceStrings.GetString(82412121), String.Empty)

       _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82548044) & bit._hexText)
       Try
           ' Only even indices are kept, so each byte is read from positions 0, 2, 4 and so on.
           ' For example, "42C80000" becomes the bytes 42 C8 00 00.
           Dim bytes As Byte() = Enumerable.Range(0, bit._hexText.Length).Where(Function(i As Integer) (i And 1) = 0).Select(AddressOf bit.ReadHexByte).ToArray()
           If bytes IsNot Nothing Then
               If bytes.Length = 4 Then
                   ' Reversing the bytes turns big-endian input into the order BitConverter reads
                   ' on little-endian hosts. Here 00 00 C8 42 reads as 100.0, which becomes 100.
                   Array.Reverse(bytes, 0, bytes.Length)
                   ' Convert.ToInt32 rounds to the nearest even integer, so 2.5 becomes 2 and 3.5
                   ' becomes 4. NaN, or values beyond Int32, throw and end in 0.
                   temp = Convert.ToInt32(BitConverter.ToSingle(bytes, 0), Globalization.CultureInfo.InvariantCulture)
               ElseIf bytes.Length = 8 Then
                   Array.Reverse(bytes, 0, bytes.Length)
                   temp = Convert.ToInt32(BitConverter.ToDouble(bytes, 0), Globalization.CultureInfo.InvariantCulture)
               End If
           End If
       Catch ex As Exception
           Dim res As String = ex.Message
       End Try
       output = temp

       Return output

   End Function

    ''' <summary>
    ''' Reads a registry value whose key path and value name both come from resource strings. The
    ''' same value name is used for the UUID element of the report. The default text is returned
    ''' when the value is absent or the read throws.
    ''' </summary>
    Public Function GetUUID() As String
       Dim Ok As String = ResourceStrings.GetString(82413855)
       Try
           ' Registry.GetValue returns the third argument when the key exists but the value does
           ' not. CStr converts stored values that are not strings.
           Ok = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82548014), ResourceStrings.GetString(82547779), ResourceStrings.GetString(82413855)))
           GetUUID = Ok
       Catch ex As Exception
           GetUUID = Ok
       End Try
   End Function

End Class
