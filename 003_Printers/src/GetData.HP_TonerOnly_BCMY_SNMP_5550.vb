' Polls one printer over SNMP for six supplies in a single GET and turns each into a record. The
' supplies are typed through _dh as toner in four colours, an image transfer kit and a fuser. The
' method builds the request from resource-string entries, sends it once, then reads the response
' by position in six independent blocks. Each block fills the shared locals Suprimento, ID, Tipo,
' Cor and PorcentagemToner, appends a delimited line to _detailLines and passes the same values to
' SaveSupplyLevel. A failure inside one block is logged and the next block still runs, while a
' failure building or sending the request writes none of the six records.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Runtime.Serialization.Formatters.Binary

Imports SnmpSharpNet
Imports System.Management
Imports System.Net.Sockets

Partial Public Class GetData

    ''' <summary>
    ''' Endereco becomes the agent IP address and Comunidade the community octet string. Nothing is
    ''' returned; results go to _detailLines and SaveSupplyLevel. MonoCounter is written with the
    ''' black, image unit and fuser records, and ColorCounter with the cyan, magenta and yellow
    ''' ones.
    ''' </summary>
    Public Sub HP_TonerOnly_BCMY_SNMP_5550(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        ' These locals are shared by all six blocks and reassigned at the start of each one, so
        ' each record carries only the values its own block set.
        Dim Suprimento As String = String.Empty
        Dim Serial As String = String.Empty
        Dim Tipo As String = String.Empty
        Dim VerificaData As String
        Dim ID As String = String.Empty
        ' Nothing on an Integer is 0, and every block reassigns this before it is used.
        Dim PorcentagemToner As Integer = Nothing
        ' Request first holds the packet chosen by version, but Target.Request overwrites it with
        ' the response, and only that response is read later. Because it is typed Object, every
        ' read from it is late-bound through CallByName.
        Dim Request As Object
        Dim result As Pdu
        Dim Cor As String = String.Empty

        Dim Tags As String
        ' Fetched once and passed unchanged to all six SaveSupplyLevel calls.
        Tags = ResourceStrings.GetString(82433432)

        Try
            Dim AgentParam As AgentParameters
            Dim peer As OctetString = New OctetString(Comunidade)
            AgentParam = New AgentParameters(peer)

            ' Taken once, before the request is sent, so all six records and detail lines share
            ' the same timestamp.
            VerificaData = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in VerSNMP do not change which branch runs.
            Select Case VerSNMP.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    AgentParam.Version = SnmpVersion.Ver1
                    Request = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    AgentParam.Version = SnmpVersion.Ver2
                    Request = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    AgentParam.Version = SnmpVersion.Ver3
                    Request = New SnmpSharpNet.SnmpV3Packet

                ' An unmatched version leaves AgentParam.Version as AgentParameters set it and
                ' Request as Nothing; the request below is still sent.
                Case Else

            End Select

            Dim Agent As IpAddress = New IpAddress(Endereco)
            ' SnmpSharpNet target on UDP port 161 with a 2000 ms timeout and one retry.
            Dim Target As UdpTarget = New UdpTarget(Agent, 161, 2000, 1)
            ' All 26 entries go into one GET PDU, so the printer is queried once. The blocks below
            ' read response positions 0 to 25 by index, so adding, removing or reordering entries
            ' here changes what each index refers to.
            result = New Pdu(PduType.Get)
            result.VbList.Add(ResourceStrings.GetString(82442369))
            result.VbList.Add(ResourceStrings.GetString(82372697))
            result.VbList.Add(ResourceStrings.GetString(82372650))
            result.VbList.Add(ResourceStrings.GetString(82442339))
            result.VbList.Add(ResourceStrings.GetString(82442309))
            result.VbList.Add(ResourceStrings.GetString(82442279))
            result.VbList.Add(ResourceStrings.GetString(82372975))
            result.VbList.Add(ResourceStrings.GetString(82372912))
            result.VbList.Add(ResourceStrings.GetString(82442745))
            result.VbList.Add(ResourceStrings.GetString(82442715))
            result.VbList.Add(ResourceStrings.GetString(82437954))
            result.VbList.Add(ResourceStrings.GetString(82372866))
            result.VbList.Add(ResourceStrings.GetString(82373335))
            result.VbList.Add(ResourceStrings.GetString(82437924))
            result.VbList.Add(ResourceStrings.GetString(82437894))
            result.VbList.Add(ResourceStrings.GetString(82442932))
            result.VbList.Add(ResourceStrings.GetString(82373273))
            result.VbList.Add(ResourceStrings.GetString(82373226))
            result.VbList.Add(ResourceStrings.GetString(82442902))
            result.VbList.Add(ResourceStrings.GetString(82442856))
            result.VbList.Add(ResourceStrings.GetString(82442826))
            result.VbList.Add(ResourceStrings.GetString(82442754))
            result.VbList.Add(ResourceStrings.GetString(82443236))
            result.VbList.Add(ResourceStrings.GetString(82443206))
            result.VbList.Add(ResourceStrings.GetString(82443134))
            result.VbList.Add(ResourceStrings.GetString(82443088))
            Try
                ' Target.Request replaces Request with the response. A throw here skips every
                ' supply block and goes to the outer Catch.
                Request = Target.Request(result, AgentParam)
            Finally
                ' Runs whether or not the request throws, so the target is closed before any
                ' supply is read or any error is logged.
                Target.Close()
            End Try

            'Incluir Contador MONO
            Try
                ' Each read takes three late-bound CallByName steps: a member of the response, the
                ' item at the given index, then a member of that item, turned into text. The black
                ' group uses positions 0 to 4: 0 for Suprimento, 2 for ID, 3 as the maximum and 4
                ' as the level; position 1 is never read.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' Serial is cleared in every block and never filled, so the serial field of each
                ' line and record is empty.
                Serial = String.Empty
                ' Three resource strings are removed from the text at position 2 before
                ' HexToString converts it.
                ID = HexToString(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                Tipo = _dh.Toner
                Cor = _dh.Color_Black
                ' Both counts are divided with /, which gives a Double, so the ratio is not
                ' truncated before it is multiplied by 100. CInt then rounds the result. For
                ' example, a level of 1234 out of 5000 gives 0.2468 × 100 = 24.68, which is stored
                ' as 25. A maximum of 0 gives Infinity or NaN, so CInt throws and this block's
                ' Catch skips the black record. A negative level or maximum is stored as the
                ' level the printer reported.
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                ' Fields are joined by one separator string. The line is added before
                ' SaveSupplyLevel runs, so it stays in _detailLines even when saving throws and
                ' the Catch runs.
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & MonoCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                ' The black toner record carries MonoCounter.
                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, MonoCounter, ID, PorcentagemToner)
            Catch ex As Exception
                ' The three trace lines share one heading built from Modelo and DeviceSerial. They
                ' log the supply and colour, then the model and serial, then the exception
                ' message. The cyan block runs next either way.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

            'Incluir Contador CYAN
            Try
                ' The cyan group uses positions 5 to 9 in the same layout as black: 5 for
                ' Suprimento, 7 for ID, 8 as the maximum and 9 as the level; 6 is never read.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Serial = String.Empty
                ' ID is cleaned the same way as for black, here from position 7.
                ID = HexToString(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                Tipo = _dh.Toner
                Cor = _dh.Color_Cyan
                ' Level from 9 and maximum from 8, so a level of 3000 out of 6000 stores 50.
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                ' The colour records carry ColorCounter where the black record carried
                ' MonoCounter.
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & ColorCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, ColorCounter, ID, PorcentagemToner)
            Catch ex As Exception
                ' Logged and skipped; the magenta block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

            'Incluir Contador Magenta
            Try
                ' The magenta group uses positions 10 to 14: 10 for Suprimento, 12 for ID, 13 as
                ' the maximum and 14 as the level; 11 is never read.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Serial = String.Empty
                ID = HexToString(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                Tipo = _dh.Toner
                Cor = _dh.Color_Magenta
                ' The level comes from 14 and the maximum from 13, with the same rounding and
                ' negative handling as the other supplies.
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & ColorCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, ColorCounter, ID, PorcentagemToner)
            Catch ex As Exception
                ' Logged and skipped; the yellow block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

            'Incluir Contador Yellow
            Try
                ' The yellow group uses positions 15 to 19: 15 for Suprimento, 17 for ID, 18 as
                ' the maximum and 19 as the level; 16 is never read.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Serial = String.Empty
                ID = HexToString(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                Tipo = _dh.Toner
                Cor = _dh.Color_Yellow
                ' The level comes from 19 and the maximum from 18.
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & ColorCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, ColorCounter, ID, PorcentagemToner)
            Catch ex As Exception
                ' Logged and skipped; the image unit block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

            'Incluir Contador UNIDADE IMAGEM
            Try
                ' The image unit and fuser groups have three positions each and no ID. The field
                ' separator is stripped from this text so it cannot split the line built below
                ' into extra fields. This group uses 20 for Suprimento.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Serial = String.Empty
                ' ID is cleared here because no position supplies one for this record.
                ID = String.Empty
                Tipo = _dh.Image_Transfer_Kit
                ' Color_Na is used for the records that have no colour.
                Cor = _dh.Color_Na
                ' The level comes from 22 and the maximum from 21.
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                ' This record carries MonoCounter, like the black toner record.
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & MonoCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, MonoCounter, ID, PorcentagemToner)
            Catch ex As Exception
                ' Logged and skipped; the fuser block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

            'incluir contador FUSOR
            Try
                ' The fuser group uses 23 for Suprimento, with the separator stripped, 24 as the
                ' maximum and 25 as the level. Position 25 is the last of the 26 requested
                ' entries.
                Suprimento = CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Serial = String.Empty
                ID = String.Empty
                Tipo = _dh.Fuser
                Cor = _dh.Color_Na
                PorcentagemToner = PercentualSuprimento(CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString), CInt(CallByName(CallByName(CallByName(Request, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString))
                _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & VerificaData & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & MonoCounter & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Tipo & ResourceStrings.GetString(82438990) & PorcentagemToner & ResourceStrings.GetString(82438990) & Cor)

                ' SaveSupplyLevel receives MonoCounter for the fuser record, as it does for black
                ' and the image unit.
                SaveSupplyLevel(Revenda, Cliente, VerificaData, Modelo, Tags, DeviceSerial, Tipo, Cor, Suprimento, MonoCounter, ID, PorcentagemToner)

            Catch ex As Exception
                ' This is the last block, so after logging the method ends.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & Suprimento & ResourceStrings.GetString(82414465) & Cor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

        Catch ex As Exception
            ' Reached when setting up, building or sending the request throws; no record is
            ' written then. The first trace line logs a fixed message here instead of the supply
            ' and colour.
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82373028))
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) + Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The level as a percentage of the maximum. A negative level or maximum is a status code
    ''' from the printer, not a quantity, so the level is kept as reported.
    ''' </summary>
    Private Shared Function PercentualSuprimento(ByVal Nivel As Integer, ByVal Maximo As Integer) As Integer
        ' A negative maximum with a non-negative level, for example 40 and -2, also returns 40, so
        ' the stored value is the raw level rather than a percentage.
        If Nivel < 0 OrElse Maximo < 0 Then Return Nivel
        ' CInt rounds halves to the nearest even number: a level of 1 out of 8 gives 12.5 and
        ' stores 12, while 3 out of 8 gives 37.5 and stores 38. A level above the maximum is not
        ' capped, so 6000 out of 5000 stores 120.
        Return CInt(Nivel / Maximo * 100)
    End Function

End Class
