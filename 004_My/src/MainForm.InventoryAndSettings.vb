' Reads a device's inventory into the form, and saves the form's settings to an XML file and to
' registry values. ReadInventory checks the address fields and pauses the refresh timer. It then
' calls Printers.GetData.StartRead and splits decrypted comma-separated records into text boxes
' and two grids, which ResetCounterGrid and ResetSupplyGrid clear first. ApplySettings copies
' control states into private fields, writes two registry values, then calls SaveSettingsFile to
' write the fields under one root element and LoadSettingsFile to read them back by position. Both
' methods depend on a fixed element order: child index n on load is the nth element written on
' save.
Imports Microsoft.Win32
Imports System.Xml

Partial Public NotInheritable Class MainForm
    Inherits Form

    ''' <summary>
    ''' Clears earlier supply rows and centers the headers of the first five columns. ReadInventory
    ''' adds rows of exactly five values, so the grid needs at least five columns or Columns(4)
    ''' throws.
    ''' </summary>
    Private Sub ResetSupplyGrid()
        GetDataGridView40().Rows.Clear()
        GetDataGridView40().Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        GetDataGridView40().Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        GetDataGridView40().Columns(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        GetDataGridView40().Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        GetDataGridView40().Columns(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' Clears the file list rows before the list is refilled and centers its header text.
    ''' </summary>
    Private Sub ResetFileListGrid()
        GetDataGridView20().Rows.Clear()
        ' The file list grid must have at least two columns.
        GetDataGridView20().Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        GetDataGridView20().Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    'Consulta informações no dispositivo
    Private Sub ReadInventory(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The refresh timer stays off for the whole read so it cannot fire mid-query. Every exit
        ' path below, including both validation exits and the catch, turns it back on.
        GetRefreshTimer().Enabled = False
        Dim vvObjReadData As Printers.GetData, vvObjReadDataArray() As String
        Dim vvObjBackupArray() As String
        Dim vvLoop1 As Integer, vvLoop2 As Integer
        Dim vvtextoOriTitulo As String

        ' The title is saved before a status suffix is appended, and each exit path restores it
        ' from this copy.
        vvtextoOriTitulo = Me.Text
        Me.Text += StringDecoder.GetString(1055820668)
        ' Both grids and the text boxes below are emptied before the address checks, so a rejected
        ' entry still leaves the previous results cleared.
        ResetCounterGrid()
        ResetSupplyGrid()
        'Limpando caixas de informações para nova pesquisa

        GetDetailTextBox9().Text = String.Empty
        GetDetailTextBox8().Text = String.Empty
        DeviceSerialTB().Text = String.Empty
        GetDetailTextBox6().Text = String.Empty
        DeviceCountTB().Text = String.Empty
        GetDetailTextBox4().Text = String.Empty
        GetDetailTextBox3().Text = String.Empty
        GetDetailTextBox2().Text = String.Empty
        GetDetailTextBox1().Text = String.Empty
        GetModeTextBox().Text = String.Empty

        ' An empty device address stops the read before StartRead is called. Equals(String.Empty)
        ' does not trim, so an address of only spaces passes here and reaches StartRead as an
        ' empty string.
        If DeviceIPTB().Text.Equals(String.Empty) = True Then
            MsgBox(StringDecoder.GetString(1055820470), MsgBoxStyle.Exclamation, StringDecoder.GetString(1055821082))
            DeviceIPTB().Focus()
            Me.Text = vvtextoOriTitulo
            GetRefreshTimer().Enabled = True
            Exit Sub
        End If

        ' The second required field gets the same check, focus and title and timer restore
        ' sequence.
        If GetDetailTextBox10().Text.Equals(String.Empty) = True Then
            MsgBox(StringDecoder.GetString(1055820355), MsgBoxStyle.Exclamation, StringDecoder.GetString(1055821082))
            GetDetailTextBox10().Focus()
            Me.Text = vvtextoOriTitulo
            GetRefreshTimer().Enabled = True
            Exit Sub
        End If


        ' The mode comes from two radio buttons. If neither is checked, _mode keeps the value it
        ' already held.
        If GetDetailRadioButton2().Checked.Equals(True) = True Then
            _mode = StringDecoder.GetString(1055820308)
        End If
        If GetDetailRadioButton1().Checked.Equals(True) = True Then
            _mode = StringDecoder.GetString(1055820288)
        End If

        vvObjReadData = New Printers.GetData
        Try

            ' StartRead receives the trimmed address and second field, the chosen mode, a False
            ' flag, and the texts of GetDetailLabel3 and KeyTB, which LoadSettingsFile fills from
            ' the settings file's first two elements.
            vvObjReadData.StartRead(DeviceIPTB().Text.Trim, GetDetailTextBox10().Text.Trim, _mode, False, GetDetailLabel3().Text, KeyTB().Text)


            ' The inventory record is decrypted and split on commas, and the nine assignments
            ' below need at least nine fields. A shorter record throws IndexOutOfRangeException
            ' into the outer catch with some boxes already filled: "a,b,c" fills three boxes and
            ' fails at index 3.
            vvObjReadDataArray = DecryptString(vvObjReadData.ArquivoInventario).Split(",")

            GetDetailTextBox9().Text = vvObjReadDataArray(0)
            GetDetailTextBox8().Text = vvObjReadDataArray(1)
            DeviceSerialTB().Text = vvObjReadDataArray(2)
            GetDetailTextBox6().Text = vvObjReadDataArray(3)
            DeviceCountTB().Text = vvObjReadDataArray(4)
            GetDetailTextBox4().Text = vvObjReadDataArray(5)
            GetDetailTextBox3().Text = vvObjReadDataArray(6)
            GetDetailTextBox2().Text = vvObjReadDataArray(7)
            GetDetailTextBox1().Text = vvObjReadDataArray(8)
            GetModeTextBox().Text = vvObjReadData.DeviceHomolog

            ' Each counter entry is decrypted and split the same way. Only fields 5 and 6 are
            ' shown, so every entry needs at least seven fields.
            For vvLoop1 = 0 To vvObjReadData.CounterList.Count - 1
                vvObjBackupArray = DecryptString(vvObjReadData.CounterList(vvLoop1).ToString).Split(",")
                CountersGrid().Rows.Add(vvObjBackupArray(5), vvObjBackupArray(6))
            Next

            ' Supply rows take fields 8, 5, 7, 6 and 9 in that column order, so each entry needs
            ' at least ten fields, and the order must match the five columns ResetSupplyGrid
            ' prepares.
            For vvLoop2 = 0 To vvObjReadData.SupplyList.Count - 1
                vvObjBackupArray = DecryptString(vvObjReadData.SupplyList(vvLoop2).ToString).Split(",")
                GetDataGridView40().Rows.Add(vvObjBackupArray(8), vvObjBackupArray(5), vvObjBackupArray(7), vvObjBackupArray(6), vvObjBackupArray(9))
            Next
            ' Binding the events list has its own handler, so a binding failure only shows its
            ' message. The read still finishes, with timer and title restored below.
            Try
                GetDataGridView44().DataSource = vvObjReadData.Eventos

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        Catch vvErro As Exception
            ' Any failure in the read or parsing lands here. Rows already added to the grids stay,
            ' the events grid is unbound, and the method returns after restoring title and timer.
            Me.Text = vvtextoOriTitulo
            GetRefreshTimer().Enabled = True
            GetDataGridView44().DataSource = Nothing
            MsgBox(StringDecoder.GetString(1055820550) & vvErro.Message, MsgBoxStyle.OkOnly, StringDecoder.GetString(1055821082))
            Exit Sub
        End Try

        Me.Text = vvtextoOriTitulo
        GetRefreshTimer().Enabled = True
    End Sub

    'Grava arquivos de configuração
    Private Sub SaveSettingsFile()
        ' The writer is opened on _configDirectory plus a StringDecoder file name with Nothing as
        ' encoding, which XmlTextWriter writes as UTF-8.
        Dim UpdateWriter As XmlTextWriter

        Try


            'Creating our new XML file via the XmlTextWriter
            UpdateWriter = New XmlTextWriter(_configDirectory & StringDecoder.GetString(1055820214), Nothing)

            UpdateWriter.WriteStartDocument()
            UpdateWriter.Formatting = Formatting.Indented

            'Create the parent node
            UpdateWriter.WriteStartElement(StringDecoder.GetString(1055821642))

            'Create our child elements, passing our values
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055820605), GetDetailLabel3().Text)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055820591), KeyTB().Text)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818969), GetDetailLabel1().Text)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818952), GetDetailLabel7().Text)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055820196), _settings.OutputFolder)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818998), _periodOption)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818983), DevicePoolUpDown().Value)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818896), _ativaImpQuebrada)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818886), _numericValueA)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818935), _checkFlagB)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818916), _timeText)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818836), _checkFlagC)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818821), _checkFlagD)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818873), _seventhText)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818862), _poolPort)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818781), _cachedValueOne)
            ' _proxyPassword is written as ApplySettings left it, the output of
            ' Secret.Cripto.Encripta, and LoadSettingsFile decrypts index 16 when it is not empty.
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818764), _proxyPassword)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055818812), _cachedValueTwo)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055819217), _checkFlagE)
            UpdateWriter.WriteElementString(StringDecoder.GetString(1055819228), _selectedIndexValue)

            'Close the active element
            UpdateWriter.WriteEndElement()

            'Close the XmlTextWriter
            UpdateWriter.Close()
            ' The success message appears only after Close returns; an exception at any earlier
            ' step shows the error text instead.
            MsgBox(StringDecoder.GetString(1055819250), MsgBoxStyle.Information, StringDecoder.GetString(1055821082))
        Catch ex As Exception
            MsgBox(StringDecoder.GetString(1055819163) & ex.Message, MsgBoxStyle.Critical, StringDecoder.GetString(1055821082))
        End Try
    End Sub
    'Fim Grava Arquivos de configuração

    'Evento para gravação do Arquivo de configurações
    Private Sub ApplySettings(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Nothing is applied or saved while GetDetailLabel7 is empty; its text becomes the fourth
        ' element of the file.
        If GetDetailLabel7().Text.Equals(String.Empty) = True Then
            MsgBox(StringDecoder.GetString(1055819197), MsgBoxStyle.Exclamation, StringDecoder.GetString(1055821082))
        Else
            ' Four radio buttons map to four StringDecoder values. If none is checked,
            ' _periodOption keeps its previous value. LoadSettingsFile compares index 5 with the
            ' same four values to reselect the button.
            If GetModeRadioButton2().Checked.Equals(True) = True Then
                _periodOption = StringDecoder.GetString(1055819094)
            End If
            If GetModeRadioButton1().Checked.Equals(True) = True Then
                _periodOption = StringDecoder.GetString(1055819075)
            End If
            If GetRadioButton5().Checked.Equals(True) = True Then
                _periodOption = StringDecoder.GetString(1055819087)
            End If
            If rbRedeFixaPool().Checked.Equals(True) = True Then
                _periodOption = StringDecoder.GetString(1055819125)
            End If
            ' Check boxes become 1 or 0 in the fields that SaveSettingsFile writes.
            If ifAtivaImpQuebrada().Checked.Equals(True) Then
                _ativaImpQuebrada = 1
            Else
                _ativaImpQuebrada = 0
            End If

            If GetCheckBox13().Checked.Equals(True) Then
                _checkFlagB = 1
            Else
                _checkFlagB = 0
            End If
            ' Convert.ToInt32 rounds a fractional Decimal to the nearest integer with ties to
            ' even, so 2.5 becomes 2 and 3.5 becomes 4.
            _numericValueA = Convert.ToInt32(GetNumericUpDown10().Value)

            _timeText = GetTextBox12().Text

            If GetCheckBox27().Checked Then
                _checkFlagC = 1
            Else
                _checkFlagC = 0
            End If
            ' Both texts are trimmed before storage, so surrounding spaces never reach the file.
            _cachedValueTwo = GetTextBox32().Text.Trim
            _cachedValueOne = GetTextBox34().Text.Trim

            'Verifica se a senha é a mesma
            If GetTextBox33().Text.Trim.Equals(GetTextBox31().Text.Trim) Then
                'Incluido para funcionar de forma automática sem perguntar se deseja ou não criptografar a senha.

                Dim vvProxyPasswordBase64 As Secret.Cripto
                ' Reached only when the two password boxes match after trimming. The trimmed text
                ' is passed through Encripta, and the result becomes the stored proxy password.
                vvProxyPasswordBase64 = New Secret.Cripto()
                _proxyPassword = vvProxyPasswordBase64.Encripta(GetTextBox33().Text.Trim)
            Else
                ' On mismatch nothing is saved and the registry is untouched, but the fields
                ' assigned earlier in this method keep their new values in memory.
                MsgBox(StringDecoder.GetString(1055819105), MsgBoxStyle.Information, StringDecoder.GetString(1055819012))
                Exit Sub
            End If
            If GetCheckBox30().Checked Then
                _checkFlagD = 1
                If GetCheckBox27().Checked Then
                    ' With both check boxes on, at least one of _cachedValueOne and _proxyPassword
                    ' must be non-empty. And evaluates both comparisons without short-circuiting.
                    If _cachedValueOne.Equals(String.Empty) And _proxyPassword.Equals(String.Empty) Then
                        MsgBox(StringDecoder.GetString(1055819049), MsgBoxStyle.Information, StringDecoder.GetString(1055821082))
                        Exit Sub
                    End If
                End If
            Else
                _checkFlagD = 0

            End If

            If GetCheckBox63().Checked Then
                _checkFlagE = 1
            Else
                _checkFlagE = 0
            End If

            ' SelectedIndex is -1 when nothing is selected. That value is saved and later assigned
            ' back to SelectedIndex on load, which clears the selection.
            _selectedIndexValue = GetComboBox66().SelectedIndex
            ' The port is stored as an integer and restored from index 14 on load.
            _poolPort = Convert.ToInt32(PoolPortUpDown().Value)
            _seventhText = GetTextBox26().Text.Trim


            ' The count is written as a string only when positive, so zero leaves any earlier
            ' registry value in place.
            If RegistryUpDown().Value > 0 Then
                My.Computer.Registry.SetValue(StringDecoder.GetString(1055820153), StringDecoder.GetString(1055820080), RegistryUpDown().Value, Microsoft.Win32.RegistryValueKind.String)
            End If

            ' The check state is written on every successful apply, stored as the string form of a
            ' Boolean.
            My.Computer.Registry.SetValue(StringDecoder.GetString(1055820153), StringDecoder.GetString(1055820070), ChangeRegDisabled().Checked, Microsoft.Win32.RegistryValueKind.String)

            ' After writing, the settings are read back through LoadSettingsFile, which refills
            ' the controls and decrypts the stored password.
            SaveSettingsFile()

            LoadSettingsFile() 'registro não estava sendo efetuado na primeira vez;
        End If

    End Sub


    ''' <summary>
    ''' Reads the settings file by child position under one root element and pushes each value into
    ''' controls and fields, mirroring SaveSettingsFile's write order. Any exception, such as a
    ''' missing file, a missing root or fewer than twenty children, jumps to the catch. Values
    ''' assigned before the failure stay, and the rest are skipped.
    ''' </summary>
    Private Sub LoadSettingsFile()

        Try

            Dim AppDocument As Xml.XmlDocument
            Dim vvProxyPasswordBase64 As Secret.Cripto
            Dim vsXmlPath As String

            AppDocument = New Xml.XmlDocument
            ' With XmlResolver set to Nothing, the document does not resolve external resources
            ' such as an external DTD while loading.
            AppDocument.XmlResolver = Nothing

            ' The path is the application directory plus the StringDecoder file name also passed
            ' to the writer in SaveSettingsFile.
            vsXmlPath = My.Application.Info.DirectoryPath & StringDecoder.GetString(1055820214)

            AppDocument.Load(vsXmlPath)

            GetDetailLabel3().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(0).InnerText
            KeyTB().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(1).InnerText
            GetDetailLabel1().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(2).InnerText
            GetDetailLabel7().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(3).InnerText
            ' Index 4, written from _settings.OutputFolder, fills SenderTB, while _configuredName
            ' is taken from _settings rather than from the file.
            SenderTB().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(4).InnerText
            _configuredName = _settings.OutputFolder

            ' When GetDetailLabel3 matches either of two StringDecoder values, the mode box
            ' becomes editable and its label changes. Otherwise those controls are left as they
            ' are.
            If GetDetailLabel3().Text.Equals(StringDecoder.GetString(1055819501)) Or GetDetailLabel3().Text.Equals(StringDecoder.GetString(1055819423)) Then
                GetModeTextBox().Enabled = True
                GetModeTextBox().ReadOnly = False
                GetModeLabel().Text = StringDecoder.GetString(1055819397)
            End If
            ' Index 5 is compared with the four period values used by ApplySettings. Only the
            ' first two also set _selectionLabel, and an unmatched value selects no button.
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(5).InnerText.Equals(StringDecoder.GetString(1055819094)) = True Then
                GetModeRadioButton2().Select()
                _selectionLabel = StringDecoder.GetString(1055819446)
            End If
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(5).InnerText.Equals(StringDecoder.GetString(1055819075)) = True Then
                GetModeRadioButton1().Select()
                _selectionLabel = StringDecoder.GetString(1055819427)
            End If
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(5).InnerText.Equals(StringDecoder.GetString(1055819087)) = True Then
                GetRadioButton5().Select()
            End If
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(5).InnerText.Equals(StringDecoder.GetString(1055819125)) = True Then
                rbRedeFixaPool().Select()
            End If

            ' The text is converted implicitly to Decimal; a non-numeric or out-of-range value
            ' throws and ends the load here.
            DevicePoolUpDown().Value = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(6).InnerText

            ' Flags are compared as text with one StringDecoder value. A non-matching value leaves
            ' this box, like the one at index 9, unchanged, while indexes 11, 12 and 18 explicitly
            ' uncheck theirs.
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(7).InnerText.Equals(StringDecoder.GetString(1055819439)) = True Then
                ifAtivaImpQuebrada().Checked = True
            End If

            GetNumericUpDown10().Value = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(8).InnerText

            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(9).InnerText.Equals(StringDecoder.GetString(1055819439)) = True Then
                GetCheckBox13().Checked = True
            End If

            GetTextBox12().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(10).InnerText
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(11).InnerText.Equals(StringDecoder.GetString(1055819439)) = True Then
                GetCheckBox27().Checked = True
            Else
                GetCheckBox27().Checked = False
            End If

            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(12).InnerText.Equals(StringDecoder.GetString(1055819439)) = True Then
                GetCheckBox30().Checked = True
            Else
                GetCheckBox30().Checked = False
            End If
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(13).InnerText.Equals(String.Empty) = True Then
                Try
                    GetTextBox26().Text = String.Empty
                Catch
                    GetTextBox26().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(13).InnerText
                End Try
            Else
                GetTextBox26().Text = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(13).InnerText
            End If

            ' A port equal to the StringDecoder value loads as 0. Otherwise the text is converted,
            ' and any conversion or range failure falls back to 8080, so a stored abc loads as
            ' 8080.
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(14).InnerText.Equals(StringDecoder.GetString(1055819351)) = True Then
                Try
                    PoolPortUpDown().Value = 0
                Catch
                    PoolPortUpDown().Value = 0
                End Try
            Else
                Try
                    PoolPortUpDown().Value = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(14).InnerText
                Catch
                    PoolPortUpDown().Value = 8080
                End Try
            End If

            ' _cachedValueOne and _cachedValueTwo come straight from indexes 15 and 17 and are
            ' then shown in their text boxes.
            _cachedValueOne = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(15).InnerText

            ' A non-empty index 16 is decrypted with the computer name passed to Decripta, and an
            ' empty one stays empty.
            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(16).InnerText <> String.Empty Then
                vvProxyPasswordBase64 = New Secret.Cripto
                vvProxyPasswordBase64.Decripta(My.Computer.Name, AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(16).InnerText)
                _proxyPassword = vvProxyPasswordBase64.Decripta(My.Computer.Name, AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(16).InnerText)
            Else
                _proxyPassword = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(16).InnerText
            End If


            _cachedValueTwo = AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(17).InnerText

            GetTextBox34().Text = _cachedValueOne
            GetTextBox32().Text = _cachedValueTwo
            ' Both password boxes get the same text, so the match check in ApplySettings passes
            ' unless the user edits one of them.
            GetTextBox33().Text = _proxyPassword
            GetTextBox31().Text = _proxyPassword

            If AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(18).InnerText.Equals(StringDecoder.GetString(1055819439)) = True Then
                GetCheckBox63().Checked = True
            Else
                GetCheckBox63().Checked = False
            End If

            ' CInt converts the stored index. A value outside the combo's item range makes
            ' SelectedIndex throw, which the catch reports.
            GetComboBox66().SelectedIndex = CInt(AppDocument.SelectSingleNode(StringDecoder.GetString(1055821642)).ChildNodes(19).InnerText)

        Catch ex As Exception
            MsgBox(StringDecoder.GetString(1055819359) & ex.Message, MsgBoxStyle.Critical, StringDecoder.GetString(1055821082))
        End Try


    End Sub
    'Fim de leitura de arquivo de configurações


    Private Sub OpenOptionsDialog(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With GetRadioButton5 checked, the My.Forms default instance of DevDefaultForm is shown
        ' modally; any other choice runs InicializaExibicao instead.
        Dim vvRunDevDefault As Form
        If GetRadioButton5().Checked.Equals(True) Then
            vvRunDevDefault = My.Forms.DevDefaultForm
            vvRunDevDefault.ShowDialog()
        Else
            InicializaExibicao()
        End If

    End Sub

End Class
