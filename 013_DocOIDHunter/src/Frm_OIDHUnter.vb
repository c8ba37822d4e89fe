Imports System.Windows.Forms
Imports System.Text
Imports SnmpSharpNet

Public Class Frm_OIDHUnter

    Private StopSNMP As Boolean

    Private Sub Frm_OIDHUnter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormataGrid()
        ' Index 0 is "Ver. 1", the first item added by the designer.
        cmb_SNMPver.SelectedIndex = 0
    End Sub

    Private Sub FormataGrid()
        Me.GridResult.Rows.Clear()
        Me.GridResult.Columns(0).HeaderCell.Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.GridResult.Columns(1).HeaderCell.Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.GridResult.Columns(2).HeaderCell.Style.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' This reads two characters at a time, so an odd trailing character is ignored. "4142" gives
    ''' "AB", and an empty string gives an empty result.
    ''' </summary>
    Public Function HexToString(ByVal hex As String) As String
        Dim sb As New StringBuilder(hex.Length \ 2)
        For i As Integer = 0 To hex.Length - 2 Step 2
            Dim bHex As String = hex.Substring(i, 2)
            Dim bNum As Byte = Convert.ToByte(bHex, 16)
            sb.Append(Chr(bNum))
        Next
        Return sb.ToString()
    End Function

    Private Sub cmd_Walk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Walk.Click
        If txt_EnderecoIP.Text.Trim.Equals("") Then
            MsgBox("Informe o endereço IP", MsgBoxStyle.Information)
            txt_EnderecoIP.Focus()
            Exit Sub
        End If
        If txt_Comunidade.Text.Trim.Equals("") Then
            MsgBox("Informe a comunidade SNMP", MsgBoxStyle.Information)
            txt_Comunidade.Focus()
            Exit Sub
        End If
        If txt_OIDRoot.Text.Trim.Equals("") Then
            MsgBox("Informe a OID Root", MsgBoxStyle.Information)
            txt_OIDRoot.Focus()
            Exit Sub
        End If

        FormataGrid()
        ' The flag is reset so that a Stop pressed during an earlier walk does not end this one at
        ' once.
        Me.StopSNMP = False
        cmd_Walk.Enabled = False
        Dim target As UdpTarget = Nothing

        Try

            ' Gera uma instância com a o parametro
            Dim oString As OctetString = New OctetString(txt_Comunidade.Text.Trim())

            ' the agent parameters class contains a community string that will be use in SNMPv1 and SNMPv2 packets

            Dim AgentParams As AgentParameters = New AgentParameters(oString)

            Dim invokeResult As SnmpPacket

            Dim DataHora As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")

            ' Determina a versão SNMP
            Select Case cmb_SNMPver.Text.ToUpper.Trim
                Case "VER. 1"
                    AgentParams.Version = SnmpVersion.Ver1
                    invokeResult = New SnmpV1Packet
                Case "VER. 2"
                    AgentParams.Version = SnmpVersion.Ver2
                    invokeResult = New SnmpV2Packet
                Case "VER. 3"
                    AgentParams.Version = SnmpVersion.Ver3
                    invokeResult = New SnmpV3Packet
            End Select

            ' UDP target

            Dim peer_IpAddress As String = Me.txt_EnderecoIP.Text.Trim()
            Dim peer As IpAddress = New IpAddress(peer_IpAddress)

            ' OID to walk
            Dim startOid As String = Me.txt_OIDRoot.Text.Trim()
            Dim rootOid As String = startOid.TrimStart("."c) & "."

            ' create a target
            ' this class describes an SNMP peer

            target = New UdpTarget(peer, 161, 2000, 1)


            ' create pdu class used for GetNextRequest calls
            Dim reqPdu As Pdu = New Pdu(PduType.GetNext)
            reqPdu.VbList.Add(startOid)


            ' A timeout or send failure raises an exception that ends the walk at the Catch below.
            invokeResult = target.Request(reqPdu, AgentParams)

            Dim lastValue As String
            ' lastValue starts as Nothing, which VB compares as an empty string, so the loop always
            ' runs at least once. It ends on a "Null" value, on end of MIB view, on Stop, or when an
            ' OID leaves the root subtree.
            While lastValue <> "FIM"
                'Para continuar a execução do sistema após cada Varbind
                Application.DoEvents()

                If Not invokeResult.Pdu.VbList.Item(0).Oid.ToString.StartsWith(rootOid) Then
                    Exit While
                End If

                'Testando se a resposta traz string com caractere contendo " ".
                'Isso é claro sinal de resposta em HEX

                If invokeResult.Pdu.VbList.Item(0).Value.ToString.Contains(" ").Equals(True) = True Then
                    'Pra não dar erro de tratar como String
                    Try
                        ' Any exception from HexToString, such as a non-hex pair, falls to the
                        ' Catch, which writes the row without the third column.
                        Me.GridResult.Rows.Add(invokeResult.Pdu.VbList.Item(0).Oid.ToString, invokeResult.Pdu.VbList.Item(0).Value.ToString, HexToString(invokeResult.Pdu.VbList.Item(0).Value.ToString.Replace("01", "").Replace("15", "").Replace(" ", "")))
                    Catch ex As Exception
                        Me.GridResult.Rows.Add(invokeResult.Pdu.VbList.Item(0).Oid.ToString, invokeResult.Pdu.VbList.Item(0).Value.ToString)
                    End Try
                Else
                    Me.GridResult.Rows.Add(invokeResult.Pdu.VbList.Item(0).Oid.ToString, invokeResult.Pdu.VbList.Item(0).Value.ToString)
                End If


                ' The OID is saved here because the VbList is cleared before the next GetNext is
                ' built from it.
                Dim lastOid As String = invokeResult.Pdu.VbList.Item(0).Oid.ToString
                lastValue = invokeResult.Pdu.VbList.Item(0).Value.ToString()

                If lastValue = "Null" Then

                    lastValue = "FIM"

                End If

                'Esta condição existe, pois para algumas MIBs a estrutura de consulta é baseada em vários Varbinds
                'Como por exemplo as MIBs do NobreBreak, onde a consulta final retorna um objeto do Tipo IPAddress.
                'Então neste caso o laço deve parar com a condição de que se o último varbind deu mensagem de erro de BUG
                'na estrutura da MIB, o laço não deve voltar a consultar a mesma MIB com o último OID que deu erro.
                'Isso provoca um ciclo infinito
                If lastValue = "SNMP End-of-MIB-View" Then
                    ' This compares against the library's text for an end-of-MIB-view value.
                    lastValue = "FIM"
                End If

                'COndição para interromper o protesso
                If Me.StopSNMP.Equals(True) Then
                    ' Stop is checked once per pass, so the request already under way still
                    ' completes.
                    lastValue = "FIM"
                End If

                ' clear varbinds
                invokeResult.Pdu.VbList.Clear()

                ' assign last oid for next loop
                reqPdu = New Pdu(PduType.GetNext)
                reqPdu.VbList.Add(lastOid)

                ' re-request with new oid
                If lastValue <> "FIM" Then
                    invokeResult = target.Request(reqPdu, AgentParams)
                End If

            End While

            MsgBox("Pronto!!")


        Catch ex As Exception
            MsgBox("Falha ao executar a chamada!" & vbCr & ex.Message)
        Finally
            If target IsNot Nothing Then
                target.Close()
            End If
            cmd_Walk.Enabled = True
        End Try


    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.StopSNMP = True
    End Sub
End Class
