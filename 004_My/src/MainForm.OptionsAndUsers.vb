' Handles the options and users pages of the main form. It checks the time and IP text boxes and
' writes and deletes small files whose names carry an IP and a range end, listing them in
' DataGridView20. It turns groups of controls on and off from check boxes, runs an external
' program in fixed sequences to install or uninstall, and loads per-user XML files into an active
' grid and an inactive grid. It also writes a settings XML file with two encrypted values. The
' handlers share form state: DeleteSelectedFile reads the row RememberSelectedRow stored, and
' RefreshTimer and tmrUsers are turned off around long work and on again afterwards.
Imports System.IO
Imports System.Xml
Imports Secret

Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Valida que las entradas sea uns hora valida en formato 24 Hrs.
    ''' </summary>
    Private Sub FormatTimeText(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Try covers the parse. Text without ":" makes hora(1) throw, and a non-numeric part
        ' makes CInt throw, so both show the same message as an out-of-range value. Only the first
        ' two parts are read, so "09:30:15" is handled as 9 and 30.
        Try
            Dim hora() As String = TextBox12.Text.Trim.Split(CChar(":"))
            Dim hor As Integer = CInt(hora(0))
            Dim min As Integer = CInt(hora(1))
            ' Hours must be 0–23 and minutes 0–59. On failure the box keeps the typed text and
            ' gets focus back so the user can correct it.
            If hor < 0 Or hor > 23 Then MsgBox(StringDecoder.GetString(1055825820), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : TextBox12.Focus() : Exit Sub
            If min < 0 Or min > 59 Then MsgBox(StringDecoder.GetString(1055825820), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : TextBox12.Focus() : Exit Sub
            ' Only checked values reach this line. Hours and minutes are each formatted with the
            ' same format string and joined with the same separator, so an input of "7:5" is
            ' rewritten in that fixed shape.
            TextBox12.Text = hor.ToString(StringDecoder.GetString(1055825847)) & StringDecoder.GetString(1055825854) & min.ToString(StringDecoder.GetString(1055825847))
        Catch ex As Exception
            MsgBox(StringDecoder.GetString(1055825820), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : TextBox12.Focus()
        End Try
    End Sub

    Private Sub OnSsClick(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Valida que la entrada sea una IP valida
    ''' </summary>
    Private Sub ValidateIpAddress2(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The trimmed text is written back so that the split here and the later split in
        ' WriteConfigFile both see it. A blank box exits with no message, so an empty field is
        ' allowed.
        txIP.Text = txIP.Text.Trim  '        Quita espacios en blanco
        If txIP.Text = String.Empty Then Exit Sub
        Dim ips() As String = txIP.Text.Split("."c) '   Lee la IP
        ' Exactly four '.'-separated parts are needed. "10.0.0" and "10.0.0.1.2" both go to the
        ' Else message.
        If ips.Count = 4 Then '        IP con valores correctos
            Try
                ' An empty or non-numeric part, as in "10..0.1", makes CInt throw, and the outer
                ' Catch shows the message.
                Dim ip1 As Integer = CInt(ips(0))
                Dim ip2 As Integer = CInt(ips(1))
                Dim ip3 As Integer = CInt(ips(2))
                Dim ip4 As Integer = CInt(ips(3))
                ' Each octet must be 0–255. A value like 256 in any position rejects the whole
                ' address.
                If ip1 < 0 Or ip2 < 0 Or ip3 < 0 Or ip4 < 0 Or ip1 > 255 Or ip2 > 255 Or ip3 > 255 Or ip4 > 255 Then MsgBox(StringDecoder.GetString(1055820434), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : txIP.Focus() : Exit Sub
                ' The text is rebuilt from the integers, so leading zeros disappear: "010" becomes
                ' 10. It uses the separator that RefreshFileList and DeleteSelectedFile also put
                ' between name parts.
                txIP.Text = ip1 & StringDecoder.GetString(1055820430) & ip2 & StringDecoder.GetString(1055820430) & ip3 & StringDecoder.GetString(1055820430) & ip4
                NumericUpDown17.Minimum = ip4
                NumericUpDown17.Maximum = 255
                Try
                    NumericUpDown17.Value = 255
                Catch
                    NumericUpDown17.Value = ip4
                End Try
            Catch
                MsgBox(StringDecoder.GetString(1055820434), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : txIP.Focus()
            End Try
        Else
            MsgBox(StringDecoder.GetString(1055820434), MsgBoxStyle.Information, StringDecoder.GetString(1055821082)) : txIP.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Carga los archivos existentes
    ''' </summary>
    Private Sub RefreshFileList()
        ' The folder under the application directory is created when it is missing, so GetFiles
        ' finds an empty folder instead of throwing.
        Dim myDirectory As New DirectoryInfo(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055820262))
        If Not myDirectory.Exists Then myDirectory.Create()
        Dim myFiles() As FileInfo = myDirectory.GetFiles() 'Arreglo de archivos
        Dim fileAct() As String 'Archivo que se esta leyendo actualmente
        Dim nomCorto As String
        Dim nomLargo As String
        'Crear el iterador para leer los archivos
        DataGridView20.Rows.Clear()
        For i As Integer = 0 To myFiles.Count - 1
            Dim busqueda As FileInfo = myFiles(i)
            ' Only files ending with the fixed extension that WriteConfigFile appends are listed.
            ' Other files in the folder are ignored.
            If busqueda.Name.EndsWith(StringDecoder.GetString(1055825830)) Then
                ' The name is split on '.' and parts 0–4 are used. A matching file with fewer than
                ' five parts throws IndexOutOfRange here, and nothing catches it.
                fileAct = busqueda.Name.Split("."c) 'Dividir los elementos de nombre de archivo
                ' For a name with parts a.b.c.d.e plus the extension, column 0 gets a, b, c and d.
                nomCorto = fileAct(0) & StringDecoder.GetString(1055820430) & fileAct(1) & StringDecoder.GetString(1055820430) & fileAct(2) & StringDecoder.GetString(1055820430) & fileAct(3)
                ' Column 1 reuses the first three parts but puts the fifth part, e, in place of
                ' the fourth. This is the value DeleteSelectedFile later reads back from the end
                ' of the row.
                nomLargo = fileAct(0) & StringDecoder.GetString(1055820430) & fileAct(1) & StringDecoder.GetString(1055820430) & fileAct(2) & StringDecoder.GetString(1055820430) & fileAct(4)
                DataGridView20.Rows.Add(nomCorto, nomLargo)
            End If
        Next

        ' Button14 is shown only while the list has rows. ToggleServerControls controls whether it
        ' is enabled, not whether it is visible.
        If DataGridView20.Rows.Count > 0 Then
            Button14.Visible = True
        Else
            Button14.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Agrega un nuevo archivo con la configuración hecha
    ''' </summary>
    Private Sub WriteConfigFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' With an empty IP no file is written, but the grid is still reloaded below.
        If Not txIP.Text = String.Empty Then
            ' The split relies on the four parts left by ValidateIpAddress2. If there are fewer,
            ' ips(3) throws inside the Try, and the error message is shown.
            Dim ips() As String = txIP.Text.Split("."c) '   Lee la IP
            Try
                ' The path joins the application directory, a fixed prefix, the four octets,
                ' NumericUpDown17's value and the extension that RefreshFileList filters on.
                ' StreamWriter overwrites an existing file with the same name, so saving the same
                ' IP and range end again replaces the file rather than adding one.
                Dim archivo As New StreamWriter(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055825744) & ips(0) & StringDecoder.GetString(1055820430) & ips(1) & StringDecoder.GetString(1055820430) & ips(2) & StringDecoder.GetString(1055820430) & ips(3) & StringDecoder.GetString(1055820430) & NumericUpDown17.Value & StringDecoder.GetString(1055825830))
                ' The body is a fixed text. The useful data is carried in the file name.
                archivo.Write(StringDecoder.GetString(1055825732))
                archivo.Close()
                archivo.Dispose()
            Catch archEx As Exception
                MsgBox(StringDecoder.GetString(1055825783) & archEx.Message, MsgBoxStyle.Information, StringDecoder.GetString(1055821082))
            End Try
        End If
        ' The grid is reloaded after success, after a caught failure, and when the IP is empty.
        RefreshFileList() 'Cargar el grid con la lista de archivos que exsten
    End Sub

    ''' <summary>
    ''' Borra archivo ya existente
    ''' </summary>
    Private Sub DeleteSelectedFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' _fileListRowIndex is the row index from the last cell event and stays 0 until one arrives. A
        ' header cell reports -1, and Item throws for that index.
        Dim IP As String = CStr(DataGridView20.Item(0, _fileListRowIndex).Value & StringDecoder.GetString(1055820430) & DataGridView20.Item(1, _fileListRowIndex).Value)
        ' The two cells are joined and split on '.'. nIP(0) to nIP(3) come from the front of
        ' column 0, and nIP(7), the eighth part, is taken as the range end. The rebuilt name must
        ' equal the one WriteConfigFile produced, or File.Exists below finds nothing.
        Dim nIP() As String = IP.Split("."c)
        Dim nomArchivo As String = nIP(0) & StringDecoder.GetString(1055820430) & nIP(1) & StringDecoder.GetString(1055820430) & nIP(2) & StringDecoder.GetString(1055820430) & nIP(3) & StringDecoder.GetString(1055820430) & nIP(7) & StringDecoder.GetString(1055825830)
        ' The prompt shows column 0 and nIP(7). Answering No leaves the file and the grid
        ' untouched.
        If MsgBox(StringDecoder.GetString(1055825685) &
            DataGridView20.Item(0, _fileListRowIndex).Value &
            StringDecoder.GetString(1055825703) & nIP(7) & StringDecoder.GetString(1055825409),
            vbQuestion & vbYesNo, StringDecoder.GetString(1055821082)) = MsgBoxResult.Yes Then
            ' A file that is already gone is skipped with no message. The reload still runs and
            ' drops its stale row.
            If File.Exists(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055825744) & nomArchivo) Then
                Try
                    ' A delete failure, such as a locked file or missing permission, is reported,
                    ' and the grid is still reloaded.
                    File.Delete(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055825744) & nomArchivo)
                Catch fw As Exception
                    MsgBox(StringDecoder.GetString(1055825709) & fw.Message, MsgBoxStyle.Exclamation, StringDecoder.GetString(1055821082))
                End Try
            End If
            RefreshFileList() 'Cargar el grid con la lista de archivos que exsten
        End If
    End Sub

    ''' <summary>
    ''' selecciona una fila de archivos
    ''' </summary>
    Private Sub RememberSelectedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' Only the row is kept and the column is ignored, so a click anywhere in a row selects
        ' that row for DeleteSelectedFile.
        _fileListRowIndex = e.RowIndex
    End Sub

    Private Sub OnSwClick(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Activa o desactiva las opciones de la conexion
    ''' </summary>
    Private Sub ToggleAdvancedOptions(ByVal sender As Object, ByVal e As System.EventArgs)
        ' These are the same five controls that ToggleFeatureGroup manages. This handler does not
        ' look at CheckBox27, so it can enable them even while that group is off.
        If CheckBox30.Checked = True Then
            Button29.Enabled = True
            TextBox32.Enabled = True
            TextBox31.Enabled = True
            TextBox33.Enabled = True
            TextBox34.Enabled = True
        End If
        If CheckBox30.Checked = False Then
            Button29.Enabled = False
            TextBox32.Enabled = False
            TextBox31.Enabled = False
            TextBox33.Enabled = False
            TextBox34.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Prepara lo referente a impresoras en red
    ''' </summary>
    Private Sub ToggleServerControls(ByVal sender As Object, ByVal e As System.EventArgs)
        ' All the IP, time and file-list controls follow CheckBox13 together. Button14 can be
        ' enabled here and still stay hidden while RefreshFileList finds no rows.
        If CheckBox13.Checked = True Then
            TextBox12.Enabled = True
            txIP.Enabled = True
            NumericUpDown17.Enabled = True
            Button15.Enabled = True
            Button14.Enabled = True
            DataGridView20.Enabled = True
        Else
            TextBox12.Enabled = False
            txIP.Enabled = False
            NumericUpDown17.Enabled = False
            Button15.Enabled = False
            Button14.Enabled = False
            DataGridView20.Enabled = False
        End If
    End Sub

    Private Sub ToggleExtraOption(ByVal sender As Object, ByVal e As System.EventArgs)
        If chkUSB.Checked = True Then
            NumericUpDown10.Enabled = True
        Else
            NumericUpDown10.Enabled = False
        End If
    End Sub

    Private Sub ToggleFeatureGroup(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Turning CheckBox27 on brings back the five CheckBox30 controls only if CheckBox30 is
        ' still checked. Turning it off disables everything but leaves CheckBox30.Checked as it
        ' was, so turning it on again restores the earlier state.
        If CheckBox27.Checked = True Then
            TextBox26.Enabled = True
            btnTPinstIP.Enabled = True
            CheckBox30.Enabled = True
            If CheckBox30.Checked = True Then
                Button29.Enabled = True
                TextBox32.Enabled = True
                TextBox31.Enabled = True
                TextBox33.Enabled = True
                TextBox34.Enabled = True
            End If
        Else
            TextBox26.Enabled = False
            btnTPinstIP.Enabled = False
            CheckBox30.Enabled = False
            Button29.Enabled = False
            TextBox32.Enabled = False
            TextBox31.Enabled = False
            TextBox33.Enabled = False
            TextBox34.Enabled = False
        End If
    End Sub

    Private Sub CaptureFirstValue(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The cached text is a trimmed copy taken when this handler runs. Later edits to TextBox34
        ' are not seen until it runs again, and CaptureSecondValue works the same way for
        ' TextBox32.
        _cachedValueOne = TextBox34.Text.Trim
    End Sub

    Private Sub CaptureSecondValue(ByVal sender As Object, ByVal e As System.EventArgs)
        _cachedValueTwo = TextBox32.Text.Trim
    End Sub

    Private Sub OpenHelpForm(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A new form is created each time and shown modally, so this handler does not return until
        ' the form is closed.
        Dim ayuda As New HelpForm
        ayuda.ShowDialog()
    End Sub

    Private Sub OpenAboutForm(ByVal sender As Object, ByVal e As System.EventArgs)
        ' PrinterModelsForm is shown modally, the same way as the help form.
        Dim modelos As New PrinterModelsForm
        modelos.ShowDialog()
    End Sub

    Private Sub RestartApplication(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Text = StringDecoder.GetString(1055824077)
        MainTabControl.Enabled = False

        ' The title change and disabled tabs cover the check, and they are undone only when the
        ' form stays open.
        ' PrinterName holds "True" encrypted when a restart is wanted; one that does not decrypt
        ' means no restart.
        Dim restart As Boolean
        Try
            restart = DecryptString(_settings.PrinterName) = "True"
        Catch
        End Try
        If restart Then
            ' Shell starts the program without waiting for it, since Wait defaults to False, and
            ' the form closes right after.
            Shell(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055824003), AppWinStyle.NormalFocus)
            Me.Close()
        End If

        MainTabControl.Enabled = True
        Me.Text = StringDecoder.GetString(1055824063)
    End Sub

    Private Sub ShowReadme(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The help form opens only when this file exists under the application directory.
        ' Otherwise the click does nothing.
        If File.Exists(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055820214)).Equals(True) Then
            Dim Paso As New HelpForm
            Paso.ShowDialog()
        End If
    End Sub

    Private Sub ShowOptions(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' CredentialsForm is shown modally from a mouse event, so the caller is blocked until it
        ' closes.
        Dim DcR As New CredentialsForm
        DcR.ShowDialog()
    End Sub

    Private Sub OnGridCellClick2(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    End Sub

    Private Sub SelectTargetFolder(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the path is chosen here, from one of two folders under the application directory
        ' picked by CheckBox69. No folder is created or checked.
        If CheckBox69.Checked = True Then
            _targetPath = My.Application.Info.DirectoryPath & StringDecoder.GetString(1055821513)
        Else
            _targetPath = My.Application.Info.DirectoryPath & StringDecoder.GetString(1055823936)
        End If
    End Sub

    Private Sub OnTiClick(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub RunInstallerSequence(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Application.DoEvents below lets queued messages run, including timer ticks. RefreshTimer
        ' is held off so its refresh can't run in the middle of the sequence.
        RefreshTimer.Enabled = False
        Dim proceso, procesoDos As Process

        ' The button text selects the mode. The second If is checked after the first branch has
        ' finished and after RefreshServiceStatus has run.
        If btnInstalar.Text.Equals(StringDecoder.GetString(1055819585)) Then
            btnInstalar.Enabled = False
            proceso = New Process()
            ' One Process object is reused: the arguments are changed and Start is called again.
            ' WaitForExit makes the second run begin only after the first has ended.
            proceso.StartInfo.UseShellExecute = True
            proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proceso.StartInfo.FileName = StringDecoder.GetString(1055817759)
            lblEstado.Text = StringDecoder.GetString(1055824981)
            ' This pumps messages so the new lblEstado text is painted before WaitForExit blocks
            ' the UI thread.
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055823969)
            proceso.Start()
            proceso.WaitForExit()
            lblEstado.Text = StringDecoder.GetString(1055824971)
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055823883)
            proceso.Start()
            proceso.WaitForExit()
            RefreshServiceStatus()
            btnInstalar.Enabled = True
        End If

        If btnInstalar.Text.Equals(StringDecoder.GetString(1055819641)) Then
            ' This mode runs only when the status label shows one specific state and DetailLabel7
            ' is not empty. An empty DetailLabel7 ends the handler with no message.
            If lblEstado.Text.Equals(StringDecoder.GetString(1055819310)) Then
                If DetailLabel7.Text <> String.Empty Then
                    lblEstado.ForeColor = Color.DodgerBlue
                    procesoDos = New Process()
                    lblEstado.Text = StringDecoder.GetString(1055817975)
                    Dim comando As String = StringDecoder.GetString(1055823916) & My.Application.Info.DirectoryPath & StringDecoder.GetString(1055824353)
                    ' Passing Wait as True makes Shell block until the command finishes, so it
                    ' completes before the two Process runs below.
                    Shell(comando, AppWinStyle.Hide, True)
                    procesoDos.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    procesoDos.StartInfo.FileName = StringDecoder.GetString(1055817759)
                    procesoDos.StartInfo.Arguments = StringDecoder.GetString(1055823969)
                    procesoDos.Start()
                    procesoDos.WaitForExit()
                    procesoDos.StartInfo.Arguments = StringDecoder.GetString(1055823883)
                    procesoDos.Start()
                    procesoDos.WaitForExit()
                    RefreshServiceStatus()
                End If
            Else
                ' Any other status text gets a warning, and no command is run.
                MsgBox(StringDecoder.GetString(1055825017), MsgBoxStyle.Exclamation, StringDecoder.GetString(1055821082))
            End If
        End If

        ' Reached after either branch, and also when neither matched the button text.
        RefreshTimer.Enabled = True
    End Sub

    Private Sub RunUninstallSequence(ByVal sender As Object, ByVal e As System.EventArgs)
        RefreshTimer.Enabled = False
        Dim proceso As Process

        ' Answering No skips everything, and only the timer is re-enabled.
        If MsgBox(StringDecoder.GetString(1055824203), vbQuestion & vbYesNo, StringDecoder.GetString(1055824409)) = MsgBoxResult.Yes Then
            proceso = New Process()
            proceso.StartInfo.UseShellExecute = True
            proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' The same program is run four times with different arguments, in a fixed order, each
            ' waited for before the next.
            proceso.StartInfo.FileName = StringDecoder.GetString(1055817759)
            lblEstado.Text = StringDecoder.GetString(1055824981)
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055823969)
            proceso.Start()
            proceso.WaitForExit()
            lblEstado.Text = StringDecoder.GetString(1055825220)
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055824419)
            proceso.Start()
            proceso.WaitForExit()
            proceso.StartInfo.UseShellExecute = True
            proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proceso.StartInfo.FileName = StringDecoder.GetString(1055817759)
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055824836)
            proceso.Start()
            proceso.WaitForExit()
            Application.DoEvents()
            proceso.StartInfo.Arguments = StringDecoder.GetString(1055824787)
            proceso.Start()
            proceso.WaitForExit()
            ' CleanSystemTraces runs after all four runs. RefreshServiceStatus then updates
            ' lblEstado, which decides the next step.
            CleanSystemTraces()
            RefreshServiceStatus()
            ' The uninstall button is hidden only when the refreshed status shows the same state
            ' that RunInstallerSequence's second mode requires.
            If lblEstado.Text.Equals(StringDecoder.GetString(1055819310)) Then
                btnDesinstalar.Visible = False
            End If
        End If

        RefreshTimer.Enabled = True
    End Sub

    Private Sub StopRefreshTimer(ByVal sender As Object, ByVal e As System.EventArgs)
        RefreshTimer.Enabled = False
        RefreshTimer.Stop()
    End Sub

    Private Sub StartRefreshTimer(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The refresh runs once right away, so the display is current without waiting a full timer
        ' interval.
        RefreshGridState()
        LoadEntries()
        RefreshTimer.Enabled = True
        RefreshTimer.Start()
    End Sub

    ''' <summary>
    ''' Carga los usuarios existentes
    ''' </summary>
    Private Sub LoadGridData()

        ' tmrUsers is off during the reload and is turned on again at the end, even after an error
        ' swallowed below.
        tmrUsers.Enabled = False

        ' Both grids are cleared first. If a file fails partway through, the grids hold only the
        ' rows added so far, and the count labels keep their old text.
        dgvUsers.Rows.Clear()

        ' Headers are centred and sorting is turned off again on every load. dgvUsers must have at
        ' least six columns, and dgvDActiv at least one.
        dgvUsers.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvUsers.Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvUsers.Columns(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvUsers.Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvUsers.Columns(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvUsers.Columns(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvUsers.Columns(5).SortMode = DataGridViewColumnSortMode.NotSortable


        dgvDActiv.Rows.Clear()

        dgvDActiv.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDActiv.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        Try
            Dim nomUsr As String
            Dim SYSRole As String
            Dim SYSTras As String
            Dim SYSDato As String
            Dim SYSEsta As String
            Dim SYSpw As String
            Dim SYSLo As String
            Dim nomAct As Integer = 0
            Dim nomDes As Integer = 0
            Dim SUsers As XmlDocument

            ' Crear subdirectorio
            If Directory.Exists(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055824825)).Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055824825))
            End If

            ' Directory.GetFiles does not promise any order, so the row order follows whatever
            ' order the file system returns.
            Dim users() As String = Directory.GetFiles(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055824808), StringDecoder.GetString(1055824734)) 'arreglo de Archivos de configuracion

            For i As Integer = 0 To users.Count - 1 'Iterador del arreglo
                SUsers = New XmlDocument
                ' With no resolver, Load does not fetch external entities or DTDs that a file
                ' refers to.
                SUsers.XmlResolver = Nothing
                SUsers.Load(users(i))
                ' Fields are read by child position under the selected node: 0 name, 1 role, then
                ' 2, 3, 4 state, 5, 6. A missing node throws NullReferenceException, and the outer
                ' Catch ends the loop for all remaining files. Reordering the elements shifts the
                ' fields.
                nomUsr = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(0).InnerText
                SYSRole = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(1).InnerText
                SYSTras = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(2).InnerText
                SYSDato = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(3).InnerText
                SYSEsta = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(4).InnerText
                SYSLo = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(5).InnerText
                SYSpw = SUsers.SelectSingleNode(StringDecoder.GetString(1055824714)).ChildNodes(6).InnerText

                ' Only a state equal to this exact string counts as active, and any other value
                ' goes to the inactive grid. Active rows use a different column order than the
                ' XML: the child at position 6 ends up in column 1.
                If SYSEsta.Equals(StringDecoder.GetString(1055824758)) Then
                    dgvUsers.Rows.Add(nomUsr, SYSpw, SYSRole, SYSTras, SYSDato, SYSLo)
                    nomAct += 1
                Else
                    dgvDActiv.Rows.Add(nomUsr)
                    nomDes += 1
                End If
            Next

            ' The counts are the rows added in this pass. For example, three active files and one
            ' inactive file give 3 and 1.
            Me.lNUsers.Text = StringDecoder.GetString(1055824764) & CStr(nomAct) & StringDecoder.GetString(1055824656)
            Me.lBUsers.Text = StringDecoder.GetString(1055824640) & CStr(nomDes) & StringDecoder.GetString(1055824656)

        Catch Ex As Exception
        End Try
        tmrUsers.Enabled = True
    End Sub

    Private Sub StartGridAutoRefresh(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The service status is refreshed and the users loaded once before the timer starts, so
        ' the page fills right away.
        RefreshServiceStatus()
        LoadGridData()
        tmrUsers.Enabled = True
        tmrUsers.Start()
    End Sub

    ''' <summary>
    ''' Se detiene el timer
    ''' </summary>
    Private Sub StopGridAutoRefresh(ByVal sender As Object, ByVal e As System.EventArgs)
        tmrUsers.Enabled = False
        tmrUsers.Stop()
    End Sub

    ''' <summary>
    ''' Recargar la lista de usuarios
    ''' </summary>
    Private Sub RefreshGridNow(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The manual reload leaves tmrUsers enabled at the end, even if StopGridAutoRefresh had
        ' stopped it before.
        tmrUsers.Enabled = False
        LoadGridData()
        tmrUsers.Enabled = True
    End Sub

    Private Sub StartPollingTimer(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The 500 ms interval is set again on every start, overriding any designer value.
        tmSUsr.Interval = 500
        tmSUsr.Enabled = True
    End Sub

    Private Sub StopPollingTimer(ByVal sender As Object, ByVal e As System.EventArgs)
        tmSUsr.Enabled = False
        tmSUsr.Stop()
    End Sub

    Private Sub OnSaveClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clicking here only reloads the settings file and writes nothing.
        LoadSettingsFile()
    End Sub

    ''' <summary>
    ''' Crea el archivo XML de ls usuarios el archivo debe de ser creado en el primer uso del admin
    ''' </summary>
    Private Sub SaveEncryptedSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' If any of the six trimmed fields is empty, a message is shown and no file is written.
        ' txSysPass is not checked, so an empty value is still encrypted and written.
        If txCentro.Text.Trim.Equals(String.Empty) Or txEDO.Text.Trim.Equals(String.Empty) Or txStdPerm.Text.Trim.Equals(String.Empty) Or txSPass.Text.Trim.Equals(String.Empty) Or txSItems.Text.Trim.Equals(String.Empty) Or txLugar.Text.Trim.Equals(String.Empty) Then
            MsgBox(StringDecoder.GetString(1055824696), MsgBoxStyle.Information, StringDecoder.GetString(1055821082))
        Else
            Try
                If Directory.Exists(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055823248)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055823248))
                End If
                Dim encriptador As New Cripto
                ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8. An existing
                ' file at this path is overwritten.
                Dim xmlWriter As New XmlTextWriter(My.Application.Info.DirectoryPath & StringDecoder.GetString(1055823291), Nothing) 'Monbre del archivo a escribir

                xmlWriter.WriteStartDocument()
                ' Setting Formatting after WriteStartDocument still indents every element written
                ' after it.
                xmlWriter.Formatting = Formatting.Indented
                xmlWriter.WriteStartElement(StringDecoder.GetString(1055821642))
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823179), txLugar.Text.Trim)
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823227), txCentro.Text.Trim)
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823206), txEDO.Text.Trim)
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823126), txStdPerm.Text.Trim)
                ' The two password-like fields are encrypted with Cripto.Encripta and are not
                ' trimmed. The other five are written trimmed as plain text, in this fixed element
                ' order.
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823104), encriptador.Encripta(txSPass.Text))
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823154), txSItems.Text.Trim)
                xmlWriter.WriteElementString(StringDecoder.GetString(1055823167), encriptador.Encripta(txSysPass.Text))
                xmlWriter.WriteEndElement()
                xmlWriter.Close()

                ' The success message includes the computer name.
                MsgBox(StringDecoder.GetString(1055823141) & My.Computer.Name & StringDecoder.GetString(1055823423), MsgBoxStyle.Information, StringDecoder.GetString(1055821082))
            Catch Ex As Exception
                MsgBox(StringDecoder.GetString(1055819163) & Ex.Message, MsgBoxStyle.Critical, StringDecoder.GetString(1055821082))
            End Try
            ' The settings are reloaded after success and after a caught failure, so the form
            ' shows whatever is now on disk.
            LoadSettingsFile()
        End If
    End Sub

End Class
