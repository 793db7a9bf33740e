<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabSearch = New System.Windows.Forms.TabControl
        Me.tabHexBytes = New System.Windows.Forms.TabPage
        Me.btnRemoveHex = New System.Windows.Forms.Button
        Me.lstSearchesHex = New System.Windows.Forms.ListBox
        Me.btnAddHex = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSearchHex = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtResultsHex = New System.Windows.Forms.TextBox
        Me.chkReverseHex = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtHexBytes = New System.Windows.Forms.TextBox
        Me.tabString = New System.Windows.Forms.TabPage
        Me.btnRemoveString = New System.Windows.Forms.Button
        Me.lstSearchesString = New System.Windows.Forms.ListBox
        Me.btnAddString = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnSearchString = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkUnicode = New System.Windows.Forms.CheckBox
        Me.chkCaseInsensitiveString = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtResultsString = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtString = New System.Windows.Forms.TextBox
        Me.tabValue = New System.Windows.Forms.TabPage
        Me.btnRemoveValue = New System.Windows.Forms.Button
        Me.lstSearchesValue = New System.Windows.Forms.ListBox
        Me.btnAddValue = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnSearchValue = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtResultsValue = New System.Windows.Forms.TextBox
        Me.chkReverseValue = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.lvwResults = New System.Windows.Forms.ListView
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnGoTo = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblPosition = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.prog = New IxsaLin.GSProgressBar
        Me.lblMaxResultsValue = New System.Windows.Forms.Label
        Me.lblMaxResultsString = New System.Windows.Forms.Label
        Me.lblMaxResultsHex = New System.Windows.Forms.Label
        Me.tabSearch.SuspendLayout()
        Me.tabHexBytes.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabString.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabValue.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabSearch
        '
        Me.tabSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSearch.Controls.Add(Me.tabHexBytes)
        Me.tabSearch.Controls.Add(Me.tabString)
        Me.tabSearch.Controls.Add(Me.tabValue)
        Me.tabSearch.Location = New System.Drawing.Point(4, 12)
        Me.tabSearch.Name = "tabSearch"
        Me.tabSearch.SelectedIndex = 0
        Me.tabSearch.Size = New System.Drawing.Size(557, 205)
        Me.tabSearch.TabIndex = 0
        '
        'tabHexBytes
        '
        Me.tabHexBytes.Controls.Add(Me.lblMaxResultsHex)
        Me.tabHexBytes.Controls.Add(Me.btnRemoveHex)
        Me.tabHexBytes.Controls.Add(Me.lstSearchesHex)
        Me.tabHexBytes.Controls.Add(Me.btnAddHex)
        Me.tabHexBytes.Controls.Add(Me.Label2)
        Me.tabHexBytes.Controls.Add(Me.btnSearchHex)
        Me.tabHexBytes.Controls.Add(Me.GroupBox1)
        Me.tabHexBytes.Controls.Add(Me.Label1)
        Me.tabHexBytes.Controls.Add(Me.txtHexBytes)
        Me.tabHexBytes.Location = New System.Drawing.Point(4, 22)
        Me.tabHexBytes.Name = "tabHexBytes"
        Me.tabHexBytes.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHexBytes.Size = New System.Drawing.Size(549, 179)
        Me.tabHexBytes.TabIndex = 0
        Me.tabHexBytes.Text = "Hex Bytes Search"
        Me.tabHexBytes.UseVisualStyleBackColor = True
        '
        'btnRemoveHex
        '
        Me.btnRemoveHex.Location = New System.Drawing.Point(266, 72)
        Me.btnRemoveHex.Name = "btnRemoveHex"
        Me.btnRemoveHex.Size = New System.Drawing.Size(70, 24)
        Me.btnRemoveHex.TabIndex = 11
        Me.btnRemoveHex.Text = "r"
        Me.btnRemoveHex.UseVisualStyleBackColor = True
        '
        'lstSearchesHex
        '
        Me.lstSearchesHex.FormattingEnabled = True
        Me.lstSearchesHex.Location = New System.Drawing.Point(15, 72)
        Me.lstSearchesHex.Name = "lstSearchesHex"
        Me.lstSearchesHex.Size = New System.Drawing.Size(242, 95)
        Me.lstSearchesHex.TabIndex = 14
        '
        'btnAddHex
        '
        Me.btnAddHex.Location = New System.Drawing.Point(266, 26)
        Me.btnAddHex.Name = "btnAddHex"
        Me.btnAddHex.Size = New System.Drawing.Size(70, 24)
        Me.btnAddHex.TabIndex = 8
        Me.btnAddHex.Text = "a"
        Me.btnAddHex.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "x"
        '
        'btnSearchHex
        '
        Me.btnSearchHex.Location = New System.Drawing.Point(446, 143)
        Me.btnSearchHex.Name = "btnSearchHex"
        Me.btnSearchHex.Size = New System.Drawing.Size(88, 24)
        Me.btnSearchHex.TabIndex = 13
        Me.btnSearchHex.Text = "s"
        Me.btnSearchHex.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtResultsHex)
        Me.GroupBox1.Controls.Add(Me.chkReverseHex)
        Me.GroupBox1.Location = New System.Drawing.Point(346, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(188, 116)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Options"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(70, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Max Results"
        '
        'txtResultsHex
        '
        Me.txtResultsHex.Location = New System.Drawing.Point(18, 80)
        Me.txtResultsHex.MaxLength = 4
        Me.txtResultsHex.Name = "txtResultsHex"
        Me.txtResultsHex.Size = New System.Drawing.Size(46, 20)
        Me.txtResultsHex.TabIndex = 5
        Me.txtResultsHex.Text = "50"
        '
        'chkReverseHex
        '
        Me.chkReverseHex.AutoSize = True
        Me.chkReverseHex.Location = New System.Drawing.Point(18, 22)
        Me.chkReverseHex.Name = "chkReverseHex"
        Me.chkReverseHex.Size = New System.Drawing.Size(129, 17)
        Me.chkReverseHex.TabIndex = 3
        Me.chkReverseHex.Text = "Check Reverse Order"
        Me.chkReverseHex.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(12, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "x"
        '
        'txtHexBytes
        '
        Me.txtHexBytes.Location = New System.Drawing.Point(15, 28)
        Me.txtHexBytes.MaxLength = 48
        Me.txtHexBytes.Name = "txtHexBytes"
        Me.txtHexBytes.Size = New System.Drawing.Size(242, 20)
        Me.txtHexBytes.TabIndex = 7
        '
        'tabString
        '
        Me.tabString.Controls.Add(Me.lblMaxResultsString)
        Me.tabString.Controls.Add(Me.btnRemoveString)
        Me.tabString.Controls.Add(Me.lstSearchesString)
        Me.tabString.Controls.Add(Me.btnAddString)
        Me.tabString.Controls.Add(Me.Label5)
        Me.tabString.Controls.Add(Me.btnSearchString)
        Me.tabString.Controls.Add(Me.GroupBox2)
        Me.tabString.Controls.Add(Me.Label8)
        Me.tabString.Controls.Add(Me.txtString)
        Me.tabString.Location = New System.Drawing.Point(4, 22)
        Me.tabString.Name = "tabString"
        Me.tabString.Padding = New System.Windows.Forms.Padding(3)
        Me.tabString.Size = New System.Drawing.Size(549, 179)
        Me.tabString.TabIndex = 1
        Me.tabString.Text = "String Search"
        Me.tabString.UseVisualStyleBackColor = True
        '
        'btnRemoveString
        '
        Me.btnRemoveString.Location = New System.Drawing.Point(266, 72)
        Me.btnRemoveString.Name = "btnRemoveString"
        Me.btnRemoveString.Size = New System.Drawing.Size(70, 24)
        Me.btnRemoveString.TabIndex = 11
        Me.btnRemoveString.Text = "Remove"
        Me.btnRemoveString.UseVisualStyleBackColor = True
        '
        'lstSearchesString
        '
        Me.lstSearchesString.FormattingEnabled = True
        Me.lstSearchesString.Location = New System.Drawing.Point(15, 72)
        Me.lstSearchesString.Name = "lstSearchesString"
        Me.lstSearchesString.Size = New System.Drawing.Size(242, 95)
        Me.lstSearchesString.TabIndex = 14
        '
        'btnAddString
        '
        Me.btnAddString.Location = New System.Drawing.Point(266, 26)
        Me.btnAddString.Name = "btnAddString"
        Me.btnAddString.Size = New System.Drawing.Size(70, 24)
        Me.btnAddString.TabIndex = 8
        Me.btnAddString.Text = "Add"
        Me.btnAddString.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Search Items"
        '
        'btnSearchString
        '
        Me.btnSearchString.Location = New System.Drawing.Point(446, 143)
        Me.btnSearchString.Name = "btnSearchString"
        Me.btnSearchString.Size = New System.Drawing.Size(88, 24)
        Me.btnSearchString.TabIndex = 13
        Me.btnSearchString.Text = "Start Search"
        Me.btnSearchString.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkUnicode)
        Me.GroupBox2.Controls.Add(Me.chkCaseInsensitiveString)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txtResultsString)
        Me.GroupBox2.Location = New System.Drawing.Point(346, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(188, 116)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Search Options"
        '
        'chkUnicode
        '
        Me.chkUnicode.AutoSize = True
        Me.chkUnicode.Location = New System.Drawing.Point(19, 44)
        Me.chkUnicode.Name = "chkUnicode"
        Me.chkUnicode.Size = New System.Drawing.Size(66, 17)
        Me.chkUnicode.TabIndex = 7
        Me.chkUnicode.Text = "Unicode"
        Me.chkUnicode.UseVisualStyleBackColor = True
        '
        'chkCaseInsensitiveString
        '
        Me.chkCaseInsensitiveString.AutoSize = True
        Me.chkCaseInsensitiveString.Location = New System.Drawing.Point(18, 21)
        Me.chkCaseInsensitiveString.Name = "chkCaseInsensitiveString"
        Me.chkCaseInsensitiveString.Size = New System.Drawing.Size(138, 17)
        Me.chkCaseInsensitiveString.TabIndex = 6
        Me.chkCaseInsensitiveString.Text = "Letters Case Insensitive"
        Me.chkCaseInsensitiveString.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(70, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Max Results"
        '
        'txtResultsString
        '
        Me.txtResultsString.Location = New System.Drawing.Point(19, 80)
        Me.txtResultsString.MaxLength = 4
        Me.txtResultsString.Name = "txtResultsString"
        Me.txtResultsString.Size = New System.Drawing.Size(45, 20)
        Me.txtResultsString.TabIndex = 5
        Me.txtResultsString.Text = "50"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 12)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(95, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "String Search Text"
        '
        'txtString
        '
        Me.txtString.Location = New System.Drawing.Point(15, 28)
        Me.txtString.MaxLength = 48
        Me.txtString.Name = "txtString"
        Me.txtString.Size = New System.Drawing.Size(242, 20)
        Me.txtString.TabIndex = 7
        '
        'tabValue
        '
        Me.tabValue.Controls.Add(Me.lblMaxResultsValue)
        Me.tabValue.Controls.Add(Me.btnRemoveValue)
        Me.tabValue.Controls.Add(Me.lstSearchesValue)
        Me.tabValue.Controls.Add(Me.btnAddValue)
        Me.tabValue.Controls.Add(Me.Label9)
        Me.tabValue.Controls.Add(Me.btnSearchValue)
        Me.tabValue.Controls.Add(Me.GroupBox3)
        Me.tabValue.Controls.Add(Me.Label11)
        Me.tabValue.Controls.Add(Me.txtValue)
        Me.tabValue.Location = New System.Drawing.Point(4, 22)
        Me.tabValue.Name = "tabValue"
        Me.tabValue.Size = New System.Drawing.Size(549, 179)
        Me.tabValue.TabIndex = 2
        Me.tabValue.Text = "Value Search"
        Me.tabValue.UseVisualStyleBackColor = True
        '
        'btnRemoveValue
        '
        Me.btnRemoveValue.Location = New System.Drawing.Point(266, 72)
        Me.btnRemoveValue.Name = "btnRemoveValue"
        Me.btnRemoveValue.Size = New System.Drawing.Size(70, 24)
        Me.btnRemoveValue.TabIndex = 11
        Me.btnRemoveValue.Text = "Remove"
        Me.btnRemoveValue.UseVisualStyleBackColor = True
        '
        'lstSearchesValue
        '
        Me.lstSearchesValue.FormattingEnabled = True
        Me.lstSearchesValue.Location = New System.Drawing.Point(15, 72)
        Me.lstSearchesValue.Name = "lstSearchesValue"
        Me.lstSearchesValue.Size = New System.Drawing.Size(242, 95)
        Me.lstSearchesValue.TabIndex = 14
        '
        'btnAddValue
        '
        Me.btnAddValue.Location = New System.Drawing.Point(266, 26)
        Me.btnAddValue.Name = "btnAddValue"
        Me.btnAddValue.Size = New System.Drawing.Size(70, 24)
        Me.btnAddValue.TabIndex = 8
        Me.btnAddValue.Text = "Add"
        Me.btnAddValue.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(69, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Search Items"
        '
        'btnSearchValue
        '
        Me.btnSearchValue.Location = New System.Drawing.Point(446, 143)
        Me.btnSearchValue.Name = "btnSearchValue"
        Me.btnSearchValue.Size = New System.Drawing.Size(88, 24)
        Me.btnSearchValue.TabIndex = 13
        Me.btnSearchValue.Text = "Start Search"
        Me.btnSearchValue.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.txtResultsValue)
        Me.GroupBox3.Controls.Add(Me.chkReverseValue)
        Me.GroupBox3.Location = New System.Drawing.Point(346, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(188, 116)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Search Options"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(70, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Max Results"
        '
        'txtResultsValue
        '
        Me.txtResultsValue.Location = New System.Drawing.Point(18, 80)
        Me.txtResultsValue.MaxLength = 4
        Me.txtResultsValue.Name = "txtResultsValue"
        Me.txtResultsValue.Size = New System.Drawing.Size(46, 20)
        Me.txtResultsValue.TabIndex = 5
        Me.txtResultsValue.Text = "50"
        '
        'chkReverseValue
        '
        Me.chkReverseValue.AutoSize = True
        Me.chkReverseValue.Location = New System.Drawing.Point(18, 22)
        Me.chkReverseValue.Name = "chkReverseValue"
        Me.chkReverseValue.Size = New System.Drawing.Size(129, 17)
        Me.chkReverseValue.TabIndex = 3
        Me.chkReverseValue.Text = "Check Reverse Order"
        Me.chkReverseValue.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 12)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 13)
        Me.Label11.TabIndex = 9
        Me.Label11.Text = "Search Value"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(15, 28)
        Me.txtValue.MaxLength = 48
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(242, 20)
        Me.txtValue.TabIndex = 7
        '
        'lvwResults
        '
        Me.lvwResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwResults.FullRowSelect = True
        Me.lvwResults.Location = New System.Drawing.Point(4, 236)
        Me.lvwResults.MultiSelect = False
        Me.lvwResults.Name = "lvwResults"
        Me.lvwResults.Size = New System.Drawing.Size(557, 111)
        Me.lvwResults.TabIndex = 3
        Me.lvwResults.UseCompatibleStateImageBehavior = False
        Me.lvwResults.View = System.Windows.Forms.View.Details
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.Location = New System.Drawing.Point(450, 353)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 24)
        Me.btnClose.TabIndex = 8
        Me.btnClose.Text = "b"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnGoTo
        '
        Me.btnGoTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGoTo.BackColor = System.Drawing.SystemColors.Control
        Me.btnGoTo.Enabled = False
        Me.btnGoTo.Location = New System.Drawing.Point(350, 353)
        Me.btnGoTo.Name = "btnGoTo"
        Me.btnGoTo.Size = New System.Drawing.Size(88, 24)
        Me.btnGoTo.TabIndex = 7
        Me.btnGoTo.Text = "b"
        Me.btnGoTo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblPosition)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Location = New System.Drawing.Point(4, 351)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(322, 26)
        Me.Panel1.TabIndex = 6
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = True
        Me.lblPosition.Location = New System.Drawing.Point(104, 6)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(0, 13)
        Me.lblPosition.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Search Position : "
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(18, 50)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(138, 17)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.Text = "Letters Case Insensitive"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(70, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Max Results"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(18, 80)
        Me.TextBox1.MaxLength = 4
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(46, 20)
        Me.TextBox1.TabIndex = 5
        Me.TextBox1.Text = "50"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(18, 22)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(129, 17)
        Me.CheckBox2.TabIndex = 3
        Me.CheckBox2.Text = "Check Reverse Order"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'prog
        '
        Me.prog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prog.BackColor = System.Drawing.Color.Gray
        Me.prog.ColorScheme = IxsaLin.GSProgressBar.GSPB_COLORSCHEME.GS_GREEN
        Me.prog.GSBackcolor = System.Drawing.Color.Gray
        Me.prog.Location = New System.Drawing.Point(4, 220)
        Me.prog.Maximum = 100
        Me.prog.Minimum = 0
        Me.prog.Name = "prog"
        Me.prog.Size = New System.Drawing.Size(557, 14)
        Me.prog.TabIndex = 2
        Me.prog.Value = 0
        '
        'lblMaxResultsValue
        '
        Me.lblMaxResultsValue.AutoSize = True
        Me.lblMaxResultsValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxResultsValue.Location = New System.Drawing.Point(287, 149)
        Me.lblMaxResultsValue.Name = "lblMaxResultsValue"
        Me.lblMaxResultsValue.Size = New System.Drawing.Size(143, 13)
        Me.lblMaxResultsValue.TabIndex = 9
        Me.lblMaxResultsValue.Text = "Maximum Results Found"
        Me.lblMaxResultsValue.Visible = False
        '
        'lblMaxResultsString
        '
        Me.lblMaxResultsString.AutoSize = True
        Me.lblMaxResultsString.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxResultsString.Location = New System.Drawing.Point(287, 149)
        Me.lblMaxResultsString.Name = "lblMaxResultsString"
        Me.lblMaxResultsString.Size = New System.Drawing.Size(143, 13)
        Me.lblMaxResultsString.TabIndex = 15
        Me.lblMaxResultsString.Text = "Maximum Results Found"
        Me.lblMaxResultsString.Visible = False
        '
        'lblMaxResultsHex
        '
        Me.lblMaxResultsHex.AutoSize = True
        Me.lblMaxResultsHex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxResultsHex.Location = New System.Drawing.Point(287, 149)
        Me.lblMaxResultsHex.Name = "lblMaxResultsHex"
        Me.lblMaxResultsHex.Size = New System.Drawing.Size(143, 13)
        Me.lblMaxResultsHex.TabIndex = 15
        Me.lblMaxResultsHex.Text = "Maximum Results Found"
        Me.lblMaxResultsHex.Visible = False
        '
        'frmSearchView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(564, 382)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnGoTo)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lvwResults)
        Me.Controls.Add(Me.prog)
        Me.Controls.Add(Me.tabSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(570, 408)
        Me.Name = "frmSearchView"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmView"
        Me.tabSearch.ResumeLayout(False)
        Me.tabHexBytes.ResumeLayout(False)
        Me.tabHexBytes.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabString.ResumeLayout(False)
        Me.tabString.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tabValue.ResumeLayout(False)
        Me.tabValue.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabSearch As System.Windows.Forms.TabControl
    Friend WithEvents tabHexBytes As System.Windows.Forms.TabPage
    Friend WithEvents tabString As System.Windows.Forms.TabPage
    Friend WithEvents tabValue As System.Windows.Forms.TabPage
    Friend WithEvents prog As IxsaLin.GSProgressBar
    Friend WithEvents lvwResults As System.Windows.Forms.ListView
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnGoTo As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnRemoveString As System.Windows.Forms.Button
    Friend WithEvents lstSearchesString As System.Windows.Forms.ListBox
    Friend WithEvents btnAddString As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSearchString As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtResultsString As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtString As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents btnRemoveValue As System.Windows.Forms.Button
    Friend WithEvents lstSearchesValue As System.Windows.Forms.ListBox
    Friend WithEvents btnAddValue As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnSearchValue As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtResultsValue As System.Windows.Forms.TextBox
    Friend WithEvents chkReverseValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents btnRemoveHex As System.Windows.Forms.Button
    Friend WithEvents lstSearchesHex As System.Windows.Forms.ListBox
    Friend WithEvents btnAddHex As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSearchHex As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtResultsHex As System.Windows.Forms.TextBox
    Friend WithEvents chkReverseHex As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHexBytes As System.Windows.Forms.TextBox
    Friend WithEvents chkCaseInsensitiveString As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnicode As System.Windows.Forms.CheckBox
    Friend WithEvents lblMaxResultsValue As System.Windows.Forms.Label
    Friend WithEvents lblMaxResultsHex As System.Windows.Forms.Label
    Friend WithEvents lblMaxResultsString As System.Windows.Forms.Label

End Class
