<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    Private _configDirectory As String
    Private _secondValue As String
    Private _firstValue As String
    Private _mode As String
    Private _periodOption As String
    Private _selectionLabel As String
    Private _checkFlagA As Integer
    Private _numericValueA As Integer
    Private _selectedRowIndex As Integer
    Private _fourthCount As Integer
    Private _checkFlagB As Integer
    Private _sixthText As String
    Private _checkFlagC As Integer
    Private _checkFlagD As Integer
    Private _seventhText As String
    Private _eighthCount As Integer
    Private _cachedValueOne As String
    Private _draftSecond As String
    Private _cachedValueTwo As String
    Private _checkFlagE As Integer
    Private _selectedIndexValue As Integer
    Private _eleventhText As String
    Private _configuredName As String
    Private _settings As TextHolder
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents _mainTabs As System.Windows.Forms.TabControl
    Friend WithEvents _firstTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _secondTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _statusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents _thirdTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _topPanel As System.Windows.Forms.Panel
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _nameLabel As System.Windows.Forms.Label
    Friend WithEvents _codeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _codeLabel As System.Windows.Forms.Label
    Friend WithEvents _firstGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _firstButton As System.Windows.Forms.Button
    Friend WithEvents _firstOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _secondOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _statusMessageLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _firstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _secondButton As System.Windows.Forms.Button
    Friend WithEvents _label01 As System.Windows.Forms.Label
    Friend WithEvents _label02 As System.Windows.Forms.Label
    Friend WithEvents _label03 As System.Windows.Forms.Label
    Friend WithEvents _label04 As System.Windows.Forms.Label
    Friend WithEvents _label05 As System.Windows.Forms.Label
    Friend WithEvents _label06 As System.Windows.Forms.Label
    Friend WithEvents _label07 As System.Windows.Forms.Label
    Friend WithEvents _label08 As System.Windows.Forms.Label
    Friend WithEvents _statusLabel01 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusLabel02 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusLabel03 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _refreshTimer As System.Windows.Forms.Timer
    Friend WithEvents _secondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _countUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _label09 As System.Windows.Forms.Label
    Friend WithEvents _textBox01 As System.Windows.Forms.TextBox
    Friend WithEvents _label10 As System.Windows.Forms.Label
    Friend WithEvents _button03 As System.Windows.Forms.Button
    Friend WithEvents _grid02 As System.Windows.Forms.DataGridView
    Friend WithEvents _thirdGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox02 As System.Windows.Forms.TextBox
    Friend WithEvents _label11 As System.Windows.Forms.Label
    Friend WithEvents _textBox03 As System.Windows.Forms.TextBox
    Friend WithEvents _label12 As System.Windows.Forms.Label
    Friend WithEvents _textBox04 As System.Windows.Forms.TextBox
    Friend WithEvents _label13 As System.Windows.Forms.Label
    Friend WithEvents _textBox05 As System.Windows.Forms.TextBox
    Friend WithEvents _label14 As System.Windows.Forms.Label
    Friend WithEvents _textBox06 As System.Windows.Forms.TextBox
    Friend WithEvents _label15 As System.Windows.Forms.Label
    Friend WithEvents _textBox07 As System.Windows.Forms.TextBox
    Friend WithEvents _label16 As System.Windows.Forms.Label
    Friend WithEvents _textBox08 As System.Windows.Forms.TextBox
    Friend WithEvents _label17 As System.Windows.Forms.Label
    Friend WithEvents _textBox09 As System.Windows.Forms.TextBox
    Friend WithEvents _label18 As System.Windows.Forms.Label
    Friend WithEvents _textBox10 As System.Windows.Forms.TextBox
    Friend WithEvents _label19 As System.Windows.Forms.Label
    Friend WithEvents _optionPanel As System.Windows.Forms.Panel
    Friend WithEvents _button04 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio03 As System.Windows.Forms.RadioButton
    Friend WithEvents _optionRadio04 As System.Windows.Forms.RadioButton
    Friend WithEvents _textBox11 As System.Windows.Forms.TextBox
    Friend WithEvents _label20 As System.Windows.Forms.Label
    Friend WithEvents _textBox12 As System.Windows.Forms.TextBox
    Friend WithEvents _label21 As System.Windows.Forms.Label
    Friend WithEvents _fourthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button05 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio05 As System.Windows.Forms.RadioButton
    Friend WithEvents _optionRadio06 As System.Windows.Forms.RadioButton
    Friend WithEvents _textBox13 As System.Windows.Forms.TextBox
    Friend WithEvents _label22 As System.Windows.Forms.Label
    Friend WithEvents _fifthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label23 As System.Windows.Forms.Label
    Friend WithEvents _label24 As System.Windows.Forms.Label
    Friend WithEvents _label25 As System.Windows.Forms.Label
    Friend WithEvents _button06 As System.Windows.Forms.Button
    Friend WithEvents _label26 As System.Windows.Forms.Label
    Friend WithEvents _label27 As System.Windows.Forms.Label
    Friend WithEvents _label28 As System.Windows.Forms.Label
    Friend WithEvents _button07 As System.Windows.Forms.Button
    Friend WithEvents _button08 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio07 As System.Windows.Forms.RadioButton
    Friend WithEvents _checkBox01 As System.Windows.Forms.CheckBox
    Friend WithEvents _sixthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _seventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label29 As System.Windows.Forms.Label
    Friend WithEvents _countUpDown02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _checkBox02 As System.Windows.Forms.CheckBox
    Friend WithEvents _textBox14 As System.Windows.Forms.TextBox
    Friend WithEvents _checkBox03 As System.Windows.Forms.CheckBox
    Friend WithEvents _button09 As System.Windows.Forms.Button
    Friend WithEvents _button10 As System.Windows.Forms.Button
    Friend WithEvents _label30 As System.Windows.Forms.Label
    Friend WithEvents _countUpDown03 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _label31 As System.Windows.Forms.Label
    Friend WithEvents _textBox15 As System.Windows.Forms.TextBox
    Friend WithEvents _grid03 As System.Windows.Forms.DataGridView
    Friend WithEvents _label32 As System.Windows.Forms.Label
    Friend WithEvents _label33 As System.Windows.Forms.Label
    Friend WithEvents _eighthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label34 As System.Windows.Forms.Label
    Friend WithEvents _label35 As System.Windows.Forms.Label
    Friend WithEvents _textBox16 As System.Windows.Forms.TextBox
    Friend WithEvents _checkBox04 As System.Windows.Forms.CheckBox
    Friend WithEvents _countUpDown04 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _button11 As System.Windows.Forms.Button
    Friend WithEvents _checkBox05 As System.Windows.Forms.CheckBox
    Friend WithEvents _textBox17 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox18 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox19 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox20 As System.Windows.Forms.TextBox
    Friend WithEvents _label36 As System.Windows.Forms.Label
    Friend WithEvents _label37 As System.Windows.Forms.Label
    Friend WithEvents _label38 As System.Windows.Forms.Label
    Friend WithEvents _label39 As System.Windows.Forms.Label
    Friend WithEvents _ninthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid04 As System.Windows.Forms.DataGridView
    Friend WithEvents _tenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button12 As System.Windows.Forms.Button
    Friend WithEvents _eleventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid05 As System.Windows.Forms.DataGridView
    Friend WithEvents _column01 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column02 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column03 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column04 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column05 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column06 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column07 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column08 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column09 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _twelfthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button13 As System.Windows.Forms.Button
    Friend WithEvents _checkBox06 As System.Windows.Forms.CheckBox
    Friend WithEvents _label40 As System.Windows.Forms.Label
    Friend WithEvents _label41 As System.Windows.Forms.Label
    Friend WithEvents _comboBox01 As System.Windows.Forms.ComboBox
    Friend WithEvents _thirteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button14 As System.Windows.Forms.Button
    Friend WithEvents _checkBox07 As System.Windows.Forms.CheckBox
    Friend WithEvents _tabPage04 As System.Windows.Forms.TabPage
    Friend WithEvents _subTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _tabPage05 As System.Windows.Forms.TabPage
    Friend WithEvents _fourteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button15 As System.Windows.Forms.Button
    Friend WithEvents _label42 As System.Windows.Forms.Label
    Friend WithEvents _button16 As System.Windows.Forms.Button
    Friend WithEvents _label43 As System.Windows.Forms.Label
    Friend WithEvents _fifteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid06 As System.Windows.Forms.DataGridView
    Friend WithEvents _sixteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid07 As System.Windows.Forms.DataGridView
    Friend WithEvents _timer02 As System.Windows.Forms.Timer
    Friend WithEvents _column17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage06 As System.Windows.Forms.TabPage
    Friend WithEvents _seventeenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid08 As System.Windows.Forms.DataGridView
    Friend WithEvents _eighteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button17 As System.Windows.Forms.Button
    Friend WithEvents _button18 As System.Windows.Forms.Button
    Friend WithEvents _label44 As System.Windows.Forms.Label
    Friend WithEvents _timer03 As System.Windows.Forms.Timer
    Friend WithEvents _nineteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button19 As System.Windows.Forms.Button
    Friend WithEvents _textBox21 As System.Windows.Forms.TextBox
    Friend WithEvents _column18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column19 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column20 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage07 As System.Windows.Forms.TabPage
    Friend WithEvents _twentiethGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button20 As System.Windows.Forms.Button
    Friend WithEvents _label45 As System.Windows.Forms.Label
    Friend WithEvents _button21 As System.Windows.Forms.Button
    Friend WithEvents _label46 As System.Windows.Forms.Label
    Friend WithEvents _twentyFirstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox22 As System.Windows.Forms.TextBox
    Friend WithEvents _label47 As System.Windows.Forms.Label
    Friend WithEvents _textBox23 As System.Windows.Forms.TextBox
    Friend WithEvents _label48 As System.Windows.Forms.Label
    Friend WithEvents _textBox24 As System.Windows.Forms.TextBox
    Friend WithEvents _label49 As System.Windows.Forms.Label
    Friend WithEvents _button22 As System.Windows.Forms.Button
    Friend WithEvents _tabPage08 As System.Windows.Forms.TabPage
    Friend WithEvents _twentySecondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid09 As System.Windows.Forms.DataGridView
    Friend WithEvents _twentyThirdGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button23 As System.Windows.Forms.Button
    Friend WithEvents _label50 As System.Windows.Forms.Label
    Friend WithEvents _button24 As System.Windows.Forms.Button
    Friend WithEvents _label51 As System.Windows.Forms.Label
    Friend WithEvents _timer04 As System.Windows.Forms.Timer
    Friend WithEvents _twentyFourthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox25 As System.Windows.Forms.TextBox
    Friend WithEvents _button25 As System.Windows.Forms.Button
    Friend WithEvents _column24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column27 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage09 As System.Windows.Forms.TabPage
    Friend WithEvents _twentyFifthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label52 As System.Windows.Forms.Label
    Friend WithEvents _textBox26 As System.Windows.Forms.TextBox
    Friend WithEvents _label53 As System.Windows.Forms.Label
    Friend WithEvents _textBox27 As System.Windows.Forms.TextBox
    Friend WithEvents _twentySixthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid10 As System.Windows.Forms.DataGridView
    Friend WithEvents _column28 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column29 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column30 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column31 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _twentySeventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button26 As System.Windows.Forms.Button
    Friend WithEvents _label54 As System.Windows.Forms.Label
    Friend WithEvents _button27 As System.Windows.Forms.Button
    Friend WithEvents _label55 As System.Windows.Forms.Label
    Friend WithEvents _button28 As System.Windows.Forms.Button
    Friend WithEvents _twentyEighthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox28 As System.Windows.Forms.TextBox
    Friend WithEvents _timer05 As System.Windows.Forms.Timer
    Friend WithEvents _twentyNinthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox29 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox30 As System.Windows.Forms.TextBox
    Friend WithEvents _label56 As System.Windows.Forms.Label
    Friend WithEvents _label57 As System.Windows.Forms.Label
    Friend WithEvents _label58 As System.Windows.Forms.Label
    Friend WithEvents _textBox31 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox32 As System.Windows.Forms.TextBox
    Friend WithEvents _label59 As System.Windows.Forms.Label
    Friend WithEvents _label60 As System.Windows.Forms.Label
    Friend WithEvents _textBox33 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox34 As System.Windows.Forms.TextBox
    Friend WithEvents _column32 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column33 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column34 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _optionRadio08 As System.Windows.Forms.RadioButton
    Friend WithEvents _thirtiethGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _countUpDown05 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _checkBox08 As System.Windows.Forms.CheckBox
    Friend WithEvents _thirtyFirstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button29 As System.Windows.Forms.Button
    Friend WithEvents _thirtySecondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button30 As System.Windows.Forms.Button

End Class
