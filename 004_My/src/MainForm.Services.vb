Imports System.Security.Cryptography
Imports System.Text

Partial Public NotInheritable Class MainForm
    Inherits Form

    Public Sub RefreshServiceStatus()
        Try
            Dim _CSL As New ServiceProcess.ServiceController("CryptoSvc")
            If _CSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                ModeDetailLabel1.ForeColor = Color.Red
                ModeDetailLabel1.Text = "Servicio CryptoSvc:" & _CSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            Else
                ModeDetailLabel1.ForeColor = Color.DodgerBlue
                ModeDetailLabel1.Text = "Servicio CryptoSvc:" & _CSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception
            ModeDetailLabel1.ForeColor = Color.Gray
            ModeDetailLabel1.Text = "No disponible"
            ModeButton.Text = "N/A"
        End Try

        Try
            Dim _KSL As New ServiceProcess.ServiceController("KeyIso")
            If _KSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                ModeDetailLabel3.ForeColor = Color.Red
                ModeDetailLabel3.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            Else
                ModeDetailLabel3.ForeColor = Color.DodgerBlue
                ModeDetailLabel3.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception

            ModeDetailLabel3.ForeColor = Color.Gray
            ModeDetailLabel3.Text = "No disponible"
            ModeButton.Text = "N/A"
        End Try

        Try
            Dim _KSL As New ServiceProcess.ServiceController("netlogon")
            If _KSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                Label21.ForeColor = Color.Red
                Label21.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            Else
                Label21.ForeColor = Color.DodgerBlue
                Label21.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception
            Label21.ForeColor = Color.Gray
            Label21.Text = "No disponible"
            ModeButton.Text = "N/A"
        End Try

        Try
            Dim _KSL As New ServiceProcess.ServiceController("samss")
            If _KSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                Label65.ForeColor = Color.Red
                Label65.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            Else
                Label65.ForeColor = Color.DodgerBlue
                Label65.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                ModeButton.Text = "Iniciar"
                Button3.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception
            Label65.ForeColor = Color.Gray
            Label65.Text = "No disponible"
            ModeButton.Text = "N/A"
        End Try

        Try
            Dim _KSL As New ServiceProcess.ServiceController("RpcSs")
            If _KSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                lb_ads_scl.ForeColor = Color.Red
                lb_ads_scl.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                lb_stop_start_txt.Text = "Iniciar"
                btn_allow_pathprinter.Visible = True
            Else
                lb_ads_scl.ForeColor = Color.DodgerBlue
                lb_ads_scl.Text = "Servicio CryptoSvc:" & _KSL.Status.ToString
                lb_stop_start_txt.Text = "Iniciar"
                btn_allow_pathprinter.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception
            lb_ads_scl.ForeColor = Color.Gray
            lb_ads_scl.Text = "No disponible"
            lb_stop_start_txt.Text = "N/A"
        End Try

        Try
            Dim _RSL As New ServiceProcess.ServiceController("LanmanWorkstation")
            If _RSL.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                lb_lanman_tss.ForeColor = Color.Red
                lb_lanman_tss.Text = "Servicio CryptoSvc:" & _RSL.Status.ToString
                lb_sop.Text = "Iniciar"
                btn_scl_tss_start_stop.Visible = True
            Else
                lb_lanman_tss.ForeColor = Color.DodgerBlue
                lb_lanman_tss.Text = "Servicio CryptoSvc:" & _RSL.Status.ToString
                lb_sop.Text = "Iniciar"
                btn_scl_tss_start_stop.Visible = True
            End If
            CheckBox69.Visible = False
        Catch ex As Exception
            lb_lanman_tss.ForeColor = Color.Gray
            lb_lanman_tss.Text = "No disponible"
            lb_sop.Text = "N/A"
        End Try


    End Sub


    Private Sub InstallServices()
        RefreshTimer.Enabled = False

        Dim _exist_path_lib As Boolean
        _exist_path_lib = System.IO.File.Exists(My.Application.Info.DirectoryPath & "\DPC.dll").Equals(False)

        If _exist_path_lib = True Then
            MsgBox("No se encontró libreria de acceso a servidor DPC.dll", MsgBoxStyle.Exclamation, "[L.A.S]")
            RefreshTimer.Enabled = True
        Else

            Try
                Dim _check_ss As Boolean
                _check_ss = ModeButton.Text.Equals("N/A")

                If _check_ss = True Then
                    Dim _check_l As Boolean
                    _check_l = DetailLabel7.Text <> String.Empty

                    If _check_l = True Then
                        Dim _REG_START As New Process
                        Dim _STOP As Boolean
                        _STOP = ModeDetailLabel3.Text.Equals("No disponible")
                        If _STOP = True Then
                            ModeDetailLabel3.Text = "Iniciando..."
                            Application.DoEvents()
                            Dim _commad_Stop_service As String
                            _commad_Stop_service = "CMD.EXE /K " & My.Application.Info.DirectoryPath & "\DPC.dll Out_Stop_services_tss_2016"

                            Shell(_commad_Stop_service, AppWinStyle.Hide, True)
                            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            _REG_START.StartInfo.FileName = "CMD.exe"
                            _REG_START.StartInfo.Arguments = "/C net stop CryptoSvc /y"
                            _REG_START.Start()
                            _REG_START.WaitForExit()

                            _REG_START.StartInfo.Arguments = "/C net start CryptoSvc"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            RefreshServiceStatus()

                        End If

                        Dim _SC_TSS_STOP As Boolean
                        _SC_TSS_STOP = ModeDetailLabel1.Text.Equals("No disponible")
                        If _SC_TSS_STOP = True Then
                            ModeDetailLabel1.Text = "Iniciando..."
                            Application.DoEvents()
                            Dim _commad_Stop_service As String
                            _commad_Stop_service = "CMD.EXE /K " & My.Application.Info.DirectoryPath & "\DPC.dll Out_Stop_services_sc_tss_2016"

                            Shell(_commad_Stop_service, AppWinStyle.Hide, True)
                            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            _REG_START.StartInfo.FileName = "CMD.exe"
                            _REG_START.StartInfo.Arguments = "/C net stop KeyIso /y"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            _REG_START.StartInfo.Arguments = "/C net start KeyIso"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            RefreshServiceStatus()

                        End If

                        Dim _PS_TSS_STOP As Boolean
                        _PS_TSS_STOP = Label21.Text.Equals("No disponible")
                        If _PS_TSS_STOP = True Then
                            Label21.Text = "Iniciando..."
                            Application.DoEvents()
                            Dim _commad_Stop_service As String
                            _commad_Stop_service = "CMD.EXE /K " & My.Application.Info.DirectoryPath & "\DPC.dll Out_Stop_services_ps_tss_2016"

                            Shell(_commad_Stop_service, AppWinStyle.Hide, True)
                            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            _REG_START.StartInfo.FileName = "CMD.exe"
                            _REG_START.StartInfo.Arguments = "/C net stop samss /y"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            _REG_START.StartInfo.Arguments = "/C net start samss"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            RefreshServiceStatus()


                        End If

                        Dim _ADS_TSS_STOP As Boolean
                        _ADS_TSS_STOP = Label65.Text.Equals("No disponible")
                        If _ADS_TSS_STOP = True Then
                            Label65.Text = "Iniciando..."
                            Application.DoEvents()
                            Dim _commad_Stop_service As String
                            _commad_Stop_service = "CMD.EXE /K " & My.Application.Info.DirectoryPath & "\DPC.dll Out_Stop_services_ads_tss_2016"

                            Shell(_commad_Stop_service, AppWinStyle.Hide, True)
                            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            _REG_START.StartInfo.FileName = "CMD.exe"
                            _REG_START.StartInfo.Arguments = "/C net stop RpcSs /y"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            _REG_START.StartInfo.Arguments = "/C net start RpcSs"
                            _REG_START.Start()
                            _REG_START.WaitForExit()
                            RefreshServiceStatus()


                        End If



                    Else
                        MsgBox("No ha sido ingresada la licencia de Servicio.", MsgBoxStyle.Exclamation, "[L.A.S]")
                    End If
                End If
            Catch ex As Exception
                MsgBox("Error al ejecutar reparación: " & ex.Message & " Se recomienda no aplicar está opción.", MsgBoxStyle.Exclamation, "[L.A.S]")
                RefreshServiceStatus()
            End Try

            RefreshTimer.Enabled = True

        End If

    End Sub

    Private Sub UninstallServices()
        RefreshTimer.Enabled = False

        Dim _check_ss As Boolean
        _check_ss = ModeButton.Text.Equals("Iniciar")

        If _check_ss = True Then
            Dim _check_l As Boolean
            _check_l = DetailLabel7.Text <> String.Empty

            If _check_l = True Then
                Dim _REG_START As New Process
                _REG_START.StartInfo.UseShellExecute = True
                _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                _REG_START.StartInfo.FileName = "CMD.exe"
                ModeDetailLabel3.Text = "Deteniendo..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net stop CryptoSvc /y"
                _REG_START.Start()
                _REG_START.WaitForExit()
                ModeDetailLabel3.Text = "Iniciando..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net start CryptoSvc"
                _REG_START.Start()
                _REG_START.WaitForExit()
                RefreshServiceStatus()

                _REG_START.StartInfo.UseShellExecute = True
                _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                _REG_START.StartInfo.FileName = "CMD.exe"
                ModeDetailLabel1.Text = "Deteniendo..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net stop KeyIso /y"
                _REG_START.Start()
                _REG_START.WaitForExit()
                ModeDetailLabel1.Text = "Iniciando..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net start KeyIso"
                _REG_START.Start()
                _REG_START.WaitForExit()
                RefreshServiceStatus()

                _REG_START.StartInfo.UseShellExecute = True
                _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                _REG_START.StartInfo.FileName = "CMD.exe"
                Label21.Text = "Deteniendo..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net stop samss /y"
                _REG_START.Start()
                _REG_START.WaitForExit()
                Label21.Text = "Iniciando..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net start samss"
                _REG_START.Start()
                _REG_START.WaitForExit()
                RefreshServiceStatus()

                _REG_START.StartInfo.UseShellExecute = True
                _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                _REG_START.StartInfo.FileName = "CMD.exe"
                Label65.Text = "Deteniendo..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net stop RpcSs /y"
                _REG_START.Start()
                _REG_START.WaitForExit()
                Label65.Text = "Iniciando..."
                Application.DoEvents()
                _REG_START.StartInfo.Arguments = "/C net start RpcSs"
                _REG_START.Start()
                _REG_START.WaitForExit()
                RefreshServiceStatus()

            Else
                MsgBox("No ha sido ingresada la licencia de servicio. Para ejecutar esta acción", MsgBoxStyle.Exclamation, "[L.A.S]")
            End If
        End If
        RefreshTimer.Enabled = True

    End Sub

    Private Sub OnToggleInstallClick(sender As Object, e As EventArgs)
        Dim _check_start As Boolean
        _check_start = ModeButton.Text.Equals("Iniciar")
        If _check_start = True Then
            ModeButton.Enabled = False
            UninstallServices()
            ModeButton.Enabled = True
        Else
            Dim _check_na As Boolean
            _check_na = ModeButton.Text.Equals("N/A")
            If _check_na = True Then
                ModeButton.Enabled = False
                InstallServices()
                ModeButton.Enabled = True
            End If
        End If
    End Sub

    Private Sub OnUninstallClick(sender As Object, e As EventArgs)
        RefreshTimer.Enabled = False
        Dim _option_start_stop As Boolean
        _option_start_stop = Not MsgBox("    Esta seguro de reiniciar los servicios    ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "[L.A.S]").Equals(MsgBoxResult.Yes)
        If _option_start_stop = True Then
            RefreshTimer.Enabled = True
            Exit Sub
        Else
            Dim _REG_START As New Process
            _REG_START.StartInfo.UseShellExecute = True
            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _REG_START.StartInfo.FileName = "CMD.exe"
            ModeDetailLabel3.Text = "Deteniendo..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net stop CryptoSvc /y"
            _REG_START.Start()
            _REG_START.WaitForExit()
            ModeDetailLabel3.Text = "Iniciando..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net start CryptoSvc"
            _REG_START.Start()
            _REG_START.WaitForExit()
            RefreshServiceStatus()

            _REG_START.StartInfo.UseShellExecute = True
            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _REG_START.StartInfo.FileName = "CMD.exe"
            ModeDetailLabel1.Text = "Deteniendo..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net stop KeyIso /y"
            _REG_START.Start()
            _REG_START.WaitForExit()
            ModeDetailLabel1.Text = "Iniciando..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net start lanmanserver"
            _REG_START.Start()
            _REG_START.WaitForExit()
            RefreshServiceStatus()

            _REG_START.StartInfo.UseShellExecute = True
            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _REG_START.StartInfo.FileName = "CMD.exe"
            Label21.Text = "Deteniendo..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net stop samss /y"
            _REG_START.Start()
            _REG_START.WaitForExit()
            Label21.Text = "Iniciando..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net start samss"
            _REG_START.Start()
            _REG_START.WaitForExit()
            RefreshServiceStatus()

            _REG_START.StartInfo.UseShellExecute = True
            _REG_START.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _REG_START.StartInfo.FileName = "CMD.exe"
            Label65.Text = "Deteniendo..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net stop RpcSs /y"
            _REG_START.Start()
            _REG_START.WaitForExit()
            Label65.Text = "Iniciando..."
            Application.DoEvents()
            _REG_START.StartInfo.Arguments = "/C net start RpcSs"
            _REG_START.Start()
            _REG_START.WaitForExit()
            RefreshServiceStatus()

            If Label21.Text = "No disponible" And ModeDetailLabel3.Text = "No disponible" And ModeDetailLabel1.Text = "No disponible" And ModeDetailLabel2.Text = "No disponible" Then
                Button3.Visible = False
            End If

            RefreshTimer.Enabled = True

        End If
    End Sub

    Private Sub OnGridCellClick(sender As Object, e As DataGridViewCellEventArgs)
        _selectedRowIndex = e.RowIndex
    End Sub

    Private Sub OnDeleteFileClick(sender As Object, e As EventArgs)
        Dim _option_del_file As Boolean
        _option_del_file = Not MsgBox("    Desea eliminar " & GridView(0, _selectedRowIndex).Value & "    ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "[L.A.S]").Equals(MsgBoxResult.Yes)
        If _option_del_file = True Then
            Exit Sub
        End If
        Dim _exist_f_print_path As Boolean
        _exist_f_print_path = IO.File.Exists(My.Application.Info.DirectoryPath & "\scheduledTool\" & GridView(0, _selectedRowIndex).Value)
        If _exist_f_print_path = True Then
            Try
                System.IO.File.Delete(My.Application.Info.DirectoryPath & "\scheduledTool\" & GridView(0, _selectedRowIndex).Value)
            Catch ex As Exception
                MsgBox("Error al eliminar archivo: " & ex.Message, MsgBoxStyle.Exclamation, "[L.A.S]")
            End Try
        End If
        RefreshGridState()
        LoadEntries()

    End Sub

    Public Function DecryptString(ciphertext As Object) As String
        ''clave unica 
        Dim password As String = "<INVENTORY_KEY_PLACEHOLDER>"
        ''sal
        Dim salt As Byte() = Encoding.ASCII.GetBytes("<SALT_PLACEHOLDER>")
        ''cifrado
        Dim deriveBytes = New Rfc2898DeriveBytes(password, salt)
        Dim rjndl As New RijndaelManaged
        ''escojemos la clave
        rjndl.Key = deriveBytes.GetBytes(16)
        ''escojemos el vector de inicialización para el desencriptado simétrico
        rjndl.IV = deriveBytes.GetBytes(16)

        Dim input_array As Byte() = Convert.FromBase64String(CStr(ciphertext))
        Using input As New IO.MemoryStream(input_array)
            Using output As New IO.MemoryStream()
                ''escojemos el derive del array del memorystream
                Using cs As New CryptoStream(input, rjndl.CreateDecryptor(), CryptoStreamMode.Read)
                    Me.CopyStream(cs, output)

                    ''pasamos array a arrya de bytes
                    Dim output_array As Byte() = output.ToArray()
                    ''escojemos la forma
                    Dim tx = New UnicodeEncoding()
                    Return tx.GetString(output_array)
                End Using
            End Using
        End Using
    End Function

    Public Sub CopyStream(source As IO.Stream, destination As IO.Stream)
        Dim bytes(2048) As Byte
        Dim len As Integer = source.Read(bytes, 0, bytes.Length - 1)
        While len <> 0
            destination.Write(bytes, 0, len)
            len = source.Read(bytes, 0, bytes.Length - 1)
        End While

    End Sub

    Private Sub OnIpAddressLeave(sender As Object, e As EventArgs)
        txt_IP_set_prn.Text = txt_IP_set_prn.Text.Trim
        Dim _ary_ip_add() As String = txt_IP_set_prn.Text.Split("."c)

        If _ary_ip_add.Count = 4 Then
            Dim _Ip1, _Ip2, _Ip3, _Ip4 As Integer
            Try
                _Ip1 = CInt(_ary_ip_add(0))
                _Ip2 = CInt(_ary_ip_add(1))
                _Ip3 = CInt(_ary_ip_add(2))
                _Ip4 = CInt(_ary_ip_add(3))

                If _Ip1 < 0 Or _Ip2 < 0 Or _Ip3 < 0 Or _Ip4 < 0 Or _Ip1 > 255 Or _Ip2 > 255 Or _Ip3 > 255 Or _Ip4 > 255 Then
                    MsgBox("La dirección IP supera el rango valido. Revise la dirección ingresada, e intente nuevamente", MsgBoxStyle.Information, "[L.A.S]")
                    txt_IP_set_prn.Focus()
                    Exit Sub
                Else
                    txt_IP_set_prn.Text = _Ip1 & "." & _Ip2 & "." & _Ip3 & "." & _Ip4
                End If

            Catch ex As Exception
                MsgBox("La dirección IP supera el rango valido. Revise la dirección ingresada, e intente nuevamente", MsgBoxStyle.Information, "[L.A.S]")
                txt_IP_set_prn.Focus()
            End Try

        End If

    End Sub

End Class
