Imports System.Windows.Forms

''' <summary>
''' 013_DocOIDHunter from its start (My.Application, main form Frm_OIDHUnter) against the printer
''' stand-in: snmpd on 127.0.0.1:161 started by stubs/snmpd/start.sh.
''' </summary>
<Collection("WinForms programs")>
Public Class Part013Tests

    ''' <summary>Starts the program, hands its form to the test and closes what is left open after.</summary>
    Private Sub WithProgram(ByVal test As Action(Of Form))
        Dim ui = StartProgram(GetType(Doc_OID_Hunter.Frm_OIDHUnter).Assembly)
        Try
            test(WaitForm(Of Doc_OID_Hunter.Frm_OIDHUnter)())
        Finally
            CloseAll(ui)
        End Try
    End Sub

    Private Function Rows(ByVal main As Form) As List(Of String)
        Dim grid = Ctl(Of DataGridView)(main, "GridResult")
        Return OnUi(main, Function() grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList())
    End Function

    <Theory>
    <InlineData("Ver. 1", "Null")>
    <InlineData("Ver. 2", "SNMP End-of-MIB-View")>
    Public Sub WalkListsTheAgentsValuesToTheEndOfItsMib(ByVal version As String, ByVal endValue As String)
        WithProgram(
            Sub(main)
                Assert.Equal("Ver. 1", OnUi(main, Function() Ctl(Of ComboBox)(main, "cmb_SNMPver").Text))
                OnUi(main, Sub() Ctl(Of TextBox)(main, "txt_EnderecoIP").Text = "127.0.0.1")
                OnUi(main, Sub() Ctl(Of ComboBox)(main, "cmb_SNMPver").Text = version)
                Click(main, "cmd_Walk")
                Assert.Equal("Pronto!!", NextBox())
                Dim linhas = Rows(main)
                Assert.Equal("1.3.6.1.2.1.1.1.0|Laser Printer LP-100|", linhas(0))
                Assert.Contains("1.3.6.1.2.1.43.5.1.1.17.1|LP100SN0012345|", linhas)
                Assert.Contains("1.3.6.1.2.1.43.10.2.1.4.1.1|12345|", linhas)
                Assert.Contains("1.3.6.1.2.1.43.11.1.1.6.1.2|Imaging Drum|", linhas)
                ' A value that is not printable comes as hex pairs; the third column decodes them.
                Assert.Contains("1.3.6.1.2.1.25.3.5.1.2.1|40 00|@" & Chr(0), linhas)
                ' The walk ends with the root's subtree.
                Assert.Equal("1.3.6.1.2.1.43.18.1.1.9.1.1|500|", linhas.Last())

                ' From the agent's last subtree the walk goes to its last OID, which the end-of-MIB
                ' answer repeats.
                OnUi(main, Sub() Ctl(Of TextBox)(main, "txt_OIDRoot").Text = ".1.3.6.1.4.1.2001")
                Click(main, "cmd_Walk")
                Assert.Equal("Pronto!!", NextBox())
                linhas = Rows(main)
                Assert.Equal(linhas(linhas.Count - 2).Split("|"c)(0) & "|" & endValue & "|", linhas.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub StopEndsTheWalkAfterTheRequestUnderWay()
        WithProgram(
            Sub(main)
                OnUi(main, Sub() Ctl(Of TextBox)(main, "txt_EnderecoIP").Text = "127.0.0.1")
                Click(main, "cmd_Walk")
                ' Queued behind the walk's click, a second Walk and Stop run in the walk's first DoEvents.
                main.BeginInvoke(New Action(Sub() Ctl(Of Button)(main, "cmd_Walk").PerformClick()))
                main.BeginInvoke(New Action(Sub() Ctl(Of Button)(main, "Button1").PerformClick()))
                Assert.Equal("Pronto!!", NextBox())
                Settle(main)
                Assert.Equal({"1.3.6.1.2.1.1.1.0|Laser Printer LP-100|"}, Rows(main).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub WalkWithoutAddressOrAgentShowsTheFormsMessages()
        WithProgram(
            Sub(main)
                Click(main, "cmd_Walk")
                Assert.Equal("Informe o endereço IP", NextBox())

                ' Nothing answers on this loopback address: the request times out after 2 x 2000 ms.
                OnUi(main, Sub() Ctl(Of TextBox)(main, "txt_EnderecoIP").Text = "127.0.0.2")
                Click(main, "cmd_Walk")
                Assert.StartsWith("Falha ao executar a chamada!" & vbCr, NextBox())
                Assert.Empty(Rows(main))
            End Sub)
    End Sub
End Class
