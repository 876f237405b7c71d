Namespace Pelvera.ReportViewer.Manager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportSettingsDialog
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportSettingsDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbsReportSettings = New System.Windows.Forms.TabControl()
        Me.tabTable = New System.Windows.Forms.TabPage()
        Me.btnSelectColumns = New System.Windows.Forms.Button()
        Me.grpSorting = New System.Windows.Forms.GroupBox()
        Me.lblSortDirection = New System.Windows.Forms.Label()
        Me.rdbtnDescending = New System.Windows.Forms.RadioButton()
        Me.rdbtnAscending = New System.Windows.Forms.RadioButton()
        Me.chkSortOnThisColumn = New System.Windows.Forms.CheckBox()
        Me.grpColumnSettings = New System.Windows.Forms.GroupBox()
        Me.chkHideRepeatedValues = New System.Windows.Forms.CheckBox()
        Me.txtColumnWidth = New System.Windows.Forms.TextBox()
        Me.lblInInches = New System.Windows.Forms.Label()
        Me.UDColumnWidth = New System.Windows.Forms.NumericUpDown()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.btnApplyThisColumnSettingForAllColumns = New System.Windows.Forms.Button()
        Me.chkMergeCells = New System.Windows.Forms.CheckBox()
        Me.grpTableColumnHeaders = New System.Windows.Forms.GroupBox()
        Me.chkTableHeaderVisibleWhenScrolling = New System.Windows.Forms.CheckBox()
        Me.chkRepeatTableHeaderRowsOnEachPage = New System.Windows.Forms.CheckBox()
        Me.lblColumnName = New System.Windows.Forms.Label()
        Me.cmbColumnNames = New System.Windows.Forms.ComboBox()
        Me.ImgLstChartType = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubTypeColumn = New System.Windows.Forms.ImageList(Me.components)
        Me.tabHeader = New System.Windows.Forms.TabPage()
        Me.grpReportSubHeaders = New System.Windows.Forms.GroupBox()
        Me.txtHeaderValue10 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName10 = New System.Windows.Forms.Label()
        Me.txtHeaderValue9 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName9 = New System.Windows.Forms.Label()
        Me.txtHeaderValue8 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName8 = New System.Windows.Forms.Label()
        Me.txtHeaderValue7 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName7 = New System.Windows.Forms.Label()
        Me.txtHeaderValue6 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName6 = New System.Windows.Forms.Label()
        Me.txtHeaderValue5 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName5 = New System.Windows.Forms.Label()
        Me.txtHeaderValue4 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName4 = New System.Windows.Forms.Label()
        Me.txtHeaderValue3 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName3 = New System.Windows.Forms.Label()
        Me.txtHeaderValue2 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName2 = New System.Windows.Forms.Label()
        Me.txtHeaderValue1 = New System.Windows.Forms.TextBox()
        Me.lblHeaderName1 = New System.Windows.Forms.Label()
        Me.grpReportMainHeaders = New System.Windows.Forms.GroupBox()
        Me.txtCurrentDateTime = New System.Windows.Forms.TextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.txtApplicationNameValue = New System.Windows.Forms.TextBox()
        Me.lblApplicationName = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ImgLstChartSubtypeBar = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeLine = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypePie = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeXyScatter = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeBubble = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeArea = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeDoughnut = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstChartSubtypeStock = New System.Windows.Forms.ImageList(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tbsReportSettings.SuspendLayout()
        Me.tabTable.SuspendLayout()
        Me.grpSorting.SuspendLayout()
        Me.grpColumnSettings.SuspendLayout()
        CType(Me.UDColumnWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTableColumnHeaders.SuspendLayout()
        Me.tabHeader.SuspendLayout()
        Me.grpReportSubHeaders.SuspendLayout()
        Me.grpReportMainHeaders.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(304, 412)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(158, 29)
        Me.TableLayoutPanel1.TabIndex = 28
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(82, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(73, 23)
        Me.btnCancel.TabIndex = 30
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(3, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(73, 23)
        Me.btnOk.TabIndex = 29
        Me.btnOk.Text = "&OK"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.tbsReportSettings, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(2, 3)
        Me.TableLayoutPanel2.MinimumSize = New System.Drawing.Size(426, 366)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(461, 409)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'tbsReportSettings
        '
        Me.tbsReportSettings.Controls.Add(Me.tabTable)
        Me.tbsReportSettings.Controls.Add(Me.tabHeader)
        Me.tbsReportSettings.Location = New System.Drawing.Point(3, 3)
        Me.tbsReportSettings.Name = "tbsReportSettings"
        Me.tbsReportSettings.SelectedIndex = 0
        Me.tbsReportSettings.Size = New System.Drawing.Size(455, 402)
        Me.tbsReportSettings.TabIndex = 1
        '
        'tabTable
        '
        Me.tabTable.Controls.Add(Me.btnSelectColumns)
        Me.tabTable.Controls.Add(Me.grpSorting)
        Me.tabTable.Controls.Add(Me.grpColumnSettings)
        Me.tabTable.Controls.Add(Me.grpTableColumnHeaders)
        Me.tabTable.Controls.Add(Me.lblColumnName)
        Me.tabTable.Controls.Add(Me.cmbColumnNames)
        Me.tabTable.Location = New System.Drawing.Point(4, 22)
        Me.tabTable.Name = "tabTable"
        Me.tabTable.Size = New System.Drawing.Size(447, 376)
        Me.tabTable.TabIndex = 2
        Me.tabTable.Text = "Table"
        Me.tabTable.UseVisualStyleBackColor = True
        '
        'btnSelectColumns
        '
        Me.btnSelectColumns.Location = New System.Drawing.Point(321, 37)
        Me.btnSelectColumns.Name = "btnSelectColumns"
        Me.btnSelectColumns.Size = New System.Drawing.Size(121, 23)
        Me.btnSelectColumns.TabIndex = 4
        Me.btnSelectColumns.Text = "Show/&Hide Columns..."
        Me.btnSelectColumns.UseVisualStyleBackColor = True
        '
        'grpSorting
        '
        Me.grpSorting.Controls.Add(Me.lblSortDirection)
        Me.grpSorting.Controls.Add(Me.rdbtnDescending)
        Me.grpSorting.Controls.Add(Me.rdbtnAscending)
        Me.grpSorting.Controls.Add(Me.chkSortOnThisColumn)
        Me.grpSorting.Location = New System.Drawing.Point(3, 184)
        Me.grpSorting.Name = "grpSorting"
        Me.grpSorting.Size = New System.Drawing.Size(439, 86)
        Me.grpSorting.TabIndex = 12
        Me.grpSorting.TabStop = False
        Me.grpSorting.Text = "Sorting"
        '
        'lblSortDirection
        '
        Me.lblSortDirection.AutoSize = True
        Me.lblSortDirection.Location = New System.Drawing.Point(40, 55)
        Me.lblSortDirection.Name = "lblSortDirection"
        Me.lblSortDirection.Size = New System.Drawing.Size(52, 13)
        Me.lblSortDirection.TabIndex = 14
        Me.lblSortDirection.Text = "Direction:"
        '
        'rdbtnDescending
        '
        Me.rdbtnDescending.AutoSize = True
        Me.rdbtnDescending.Location = New System.Drawing.Point(183, 55)
        Me.rdbtnDescending.Name = "rdbtnDescending"
        Me.rdbtnDescending.Size = New System.Drawing.Size(82, 17)
        Me.rdbtnDescending.TabIndex = 16
        Me.rdbtnDescending.TabStop = True
        Me.rdbtnDescending.Text = "Desc&ending"
        Me.rdbtnDescending.UseVisualStyleBackColor = True
        '
        'rdbtnAscending
        '
        Me.rdbtnAscending.AutoSize = True
        Me.rdbtnAscending.Location = New System.Drawing.Point(100, 55)
        Me.rdbtnAscending.Name = "rdbtnAscending"
        Me.rdbtnAscending.Size = New System.Drawing.Size(75, 17)
        Me.rdbtnAscending.TabIndex = 15
        Me.rdbtnAscending.TabStop = True
        Me.rdbtnAscending.Text = "&Ascending"
        Me.rdbtnAscending.UseVisualStyleBackColor = True
        '
        'chkSortOnThisColumn
        '
        Me.chkSortOnThisColumn.AutoSize = True
        Me.chkSortOnThisColumn.Location = New System.Drawing.Point(19, 29)
        Me.chkSortOnThisColumn.Name = "chkSortOnThisColumn"
        Me.chkSortOnThisColumn.Size = New System.Drawing.Size(116, 17)
        Me.chkSortOnThisColumn.TabIndex = 13
        Me.chkSortOnThisColumn.Text = "&Sort on this column"
        Me.chkSortOnThisColumn.UseVisualStyleBackColor = True
        '
        'grpColumnSettings
        '
        Me.grpColumnSettings.Controls.Add(Me.chkHideRepeatedValues)
        Me.grpColumnSettings.Controls.Add(Me.txtColumnWidth)
        Me.grpColumnSettings.Controls.Add(Me.lblInInches)
        Me.grpColumnSettings.Controls.Add(Me.UDColumnWidth)
        Me.grpColumnSettings.Controls.Add(Me.lblWidth)
        Me.grpColumnSettings.Controls.Add(Me.btnApplyThisColumnSettingForAllColumns)
        Me.grpColumnSettings.Controls.Add(Me.chkMergeCells)
        Me.grpColumnSettings.Location = New System.Drawing.Point(3, 63)
        Me.grpColumnSettings.Name = "grpColumnSettings"
        Me.grpColumnSettings.Size = New System.Drawing.Size(439, 117)
        Me.grpColumnSettings.TabIndex = 5
        Me.grpColumnSettings.TabStop = False
        Me.grpColumnSettings.Text = "Column settings"
        '
        'chkHideRepeatedValues
        '
        Me.chkHideRepeatedValues.AutoSize = True
        Me.chkHideRepeatedValues.Location = New System.Drawing.Point(19, 58)
        Me.chkHideRepeatedValues.Name = "chkHideRepeatedValues"
        Me.chkHideRepeatedValues.Size = New System.Drawing.Size(127, 17)
        Me.chkHideRepeatedValues.TabIndex = 12
        Me.chkHideRepeatedValues.Text = "Hide re&peated values"
        Me.chkHideRepeatedValues.UseVisualStyleBackColor = True
        '
        'txtColumnWidth
        '
        Me.txtColumnWidth.Location = New System.Drawing.Point(94, 25)
        Me.txtColumnWidth.Name = "txtColumnWidth"
        Me.txtColumnWidth.Size = New System.Drawing.Size(52, 20)
        Me.txtColumnWidth.TabIndex = 7
        '
        'lblInInches
        '
        Me.lblInInches.AutoSize = True
        Me.lblInInches.Location = New System.Drawing.Point(163, 28)
        Me.lblInInches.Name = "lblInInches"
        Me.lblInInches.Size = New System.Drawing.Size(50, 13)
        Me.lblInInches.TabIndex = 9
        Me.lblInInches.Text = "in Inches"
        '
        'UDColumnWidth
        '
        Me.UDColumnWidth.DecimalPlaces = 1
        Me.UDColumnWidth.Increment = New Decimal(New Integer() {2, 0, 0, 65536})
        Me.UDColumnWidth.Location = New System.Drawing.Point(126, 25)
        Me.UDColumnWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.UDColumnWidth.Name = "UDColumnWidth"
        Me.UDColumnWidth.Size = New System.Drawing.Size(36, 20)
        Me.UDColumnWidth.TabIndex = 8
        '
        'lblWidth
        '
        Me.lblWidth.AutoSize = True
        Me.lblWidth.Location = New System.Drawing.Point(16, 27)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(76, 13)
        Me.lblWidth.TabIndex = 6
        Me.lblWidth.Text = "Column W&idth:"
        '
        'btnApplyThisColumnSettingForAllColumns
        '
        Me.btnApplyThisColumnSettingForAllColumns.Location = New System.Drawing.Point(310, 88)
        Me.btnApplyThisColumnSettingForAllColumns.Name = "btnApplyThisColumnSettingForAllColumns"
        Me.btnApplyThisColumnSettingForAllColumns.Size = New System.Drawing.Size(121, 23)
        Me.btnApplyThisColumnSettingForAllColumns.TabIndex = 11
        Me.btnApplyThisColumnSettingForAllColumns.Text = "Appl&y to all columns"
        Me.btnApplyThisColumnSettingForAllColumns.UseVisualStyleBackColor = True
        '
        'chkMergeCells
        '
        Me.chkMergeCells.AutoSize = True
        Me.chkMergeCells.Location = New System.Drawing.Point(166, 58)
        Me.chkMergeCells.Name = "chkMergeCells"
        Me.chkMergeCells.Size = New System.Drawing.Size(80, 17)
        Me.chkMergeCells.TabIndex = 10
        Me.chkMergeCells.Text = "&Merge cells"
        Me.chkMergeCells.UseVisualStyleBackColor = True
        '
        'grpTableColumnHeaders
        '
        Me.grpTableColumnHeaders.Controls.Add(Me.chkTableHeaderVisibleWhenScrolling)
        Me.grpTableColumnHeaders.Controls.Add(Me.chkRepeatTableHeaderRowsOnEachPage)
        Me.grpTableColumnHeaders.Location = New System.Drawing.Point(3, 275)
        Me.grpTableColumnHeaders.Name = "grpTableColumnHeaders"
        Me.grpTableColumnHeaders.Size = New System.Drawing.Size(439, 82)
        Me.grpTableColumnHeaders.TabIndex = 17
        Me.grpTableColumnHeaders.TabStop = False
        Me.grpTableColumnHeaders.Text = "Table column headers"
        '
        'chkTableHeaderVisibleWhenScrolling
        '
        Me.chkTableHeaderVisibleWhenScrolling.AutoSize = True
        Me.chkTableHeaderVisibleWhenScrolling.Location = New System.Drawing.Point(20, 49)
        Me.chkTableHeaderVisibleWhenScrolling.Name = "chkTableHeaderVisibleWhenScrolling"
        Me.chkTableHeaderVisibleWhenScrolling.Size = New System.Drawing.Size(257, 17)
        Me.chkTableHeaderVisibleWhenScrolling.TabIndex = 19
        Me.chkTableHeaderVisibleWhenScrolling.Text = "Table header should remain &visible while scrolling"
        Me.chkTableHeaderVisibleWhenScrolling.UseVisualStyleBackColor = True
        '
        'chkRepeatTableHeaderRowsOnEachPage
        '
        Me.chkRepeatTableHeaderRowsOnEachPage.AutoSize = True
        Me.chkRepeatTableHeaderRowsOnEachPage.Location = New System.Drawing.Point(20, 26)
        Me.chkRepeatTableHeaderRowsOnEachPage.Name = "chkRepeatTableHeaderRowsOnEachPage"
        Me.chkRepeatTableHeaderRowsOnEachPage.Size = New System.Drawing.Size(217, 17)
        Me.chkRepeatTableHeaderRowsOnEachPage.TabIndex = 18
        Me.chkRepeatTableHeaderRowsOnEachPage.Text = "&Repeat table header rows on each page"
        Me.chkRepeatTableHeaderRowsOnEachPage.UseVisualStyleBackColor = True
        '
        'lblColumnName
        '
        Me.lblColumnName.AutoSize = True
        Me.lblColumnName.Location = New System.Drawing.Point(2, 13)
        Me.lblColumnName.Name = "lblColumnName"
        Me.lblColumnName.Size = New System.Drawing.Size(76, 13)
        Me.lblColumnName.TabIndex = 2
        Me.lblColumnName.Text = "Column &Name:"
        '
        'cmbColumnNames
        '
        Me.cmbColumnNames.FormattingEnabled = True
        Me.cmbColumnNames.Location = New System.Drawing.Point(80, 10)
        Me.cmbColumnNames.Name = "cmbColumnNames"
        Me.cmbColumnNames.Size = New System.Drawing.Size(362, 21)
        Me.cmbColumnNames.TabIndex = 3
        Me.cmbColumnNames.Text = "Select a column"
        '
        'ImgLstChartType
        '
        Me.ImgLstChartType.ImageStream = CType(resources.GetObject("ImgLstChartType.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartType.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartType.Images.SetKeyName(0, "column.bmp")
        Me.ImgLstChartType.Images.SetKeyName(1, "bar.bmp")
        Me.ImgLstChartType.Images.SetKeyName(2, "line.bmp")
        Me.ImgLstChartType.Images.SetKeyName(3, "pie.bmp")
        Me.ImgLstChartType.Images.SetKeyName(4, "xy.bmp")
        Me.ImgLstChartType.Images.SetKeyName(5, "bubble.bmp")
        Me.ImgLstChartType.Images.SetKeyName(6, "area.bmp")
        Me.ImgLstChartType.Images.SetKeyName(7, "doughnut.bmp")
        Me.ImgLstChartType.Images.SetKeyName(8, "stock.bmp")
        '
        'ImgLstChartSubTypeColumn
        '
        Me.ImgLstChartSubTypeColumn.ImageStream = CType(resources.GetObject("ImgLstChartSubTypeColumn.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubTypeColumn.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubTypeColumn.Images.SetKeyName(0, "simple.bmp")
        Me.ImgLstChartSubTypeColumn.Images.SetKeyName(1, "stacked.bmp")
        Me.ImgLstChartSubTypeColumn.Images.SetKeyName(2, "percent stacked.bmp")
        '
        'tabHeader
        '
        Me.tabHeader.Controls.Add(Me.grpReportSubHeaders)
        Me.tabHeader.Controls.Add(Me.grpReportMainHeaders)
        Me.tabHeader.Location = New System.Drawing.Point(4, 22)
        Me.tabHeader.Name = "tabHeader"
        Me.tabHeader.Size = New System.Drawing.Size(447, 376)
        Me.tabHeader.TabIndex = 3
        Me.tabHeader.Text = "Headers"
        Me.tabHeader.UseVisualStyleBackColor = True
        '
        'grpReportSubHeaders
        '
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue10)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName10)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue9)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName9)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue8)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName8)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue7)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName7)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue6)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName6)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue5)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName5)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue4)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName4)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue3)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName3)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue2)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName2)
        Me.grpReportSubHeaders.Controls.Add(Me.txtHeaderValue1)
        Me.grpReportSubHeaders.Controls.Add(Me.lblHeaderName1)
        Me.grpReportSubHeaders.Location = New System.Drawing.Point(3, 78)
        Me.grpReportSubHeaders.Name = "grpReportSubHeaders"
        Me.grpReportSubHeaders.Size = New System.Drawing.Size(439, 291)
        Me.grpReportSubHeaders.TabIndex = 7
        Me.grpReportSubHeaders.TabStop = False
        Me.grpReportSubHeaders.Text = "Report &Sub-headers"
        '
        'txtHeaderValue10
        '
        Me.txtHeaderValue10.Location = New System.Drawing.Point(202, 258)
        Me.txtHeaderValue10.Name = "txtHeaderValue10"
        Me.txtHeaderValue10.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue10.TabIndex = 27
        Me.txtHeaderValue10.Visible = False
        '
        'lblHeaderName10
        '
        Me.lblHeaderName10.Location = New System.Drawing.Point(13, 261)
        Me.lblHeaderName10.Name = "lblHeaderName10"
        Me.lblHeaderName10.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName10.TabIndex = 26
        Me.lblHeaderName10.Visible = False
        '
        'txtHeaderValue9
        '
        Me.txtHeaderValue9.Location = New System.Drawing.Point(202, 232)
        Me.txtHeaderValue9.Name = "txtHeaderValue9"
        Me.txtHeaderValue9.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue9.TabIndex = 25
        Me.txtHeaderValue9.Visible = False
        '
        'lblHeaderName9
        '
        Me.lblHeaderName9.Location = New System.Drawing.Point(13, 235)
        Me.lblHeaderName9.Name = "lblHeaderName9"
        Me.lblHeaderName9.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName9.TabIndex = 24
        Me.lblHeaderName9.Visible = False
        '
        'txtHeaderValue8
        '
        Me.txtHeaderValue8.Location = New System.Drawing.Point(202, 206)
        Me.txtHeaderValue8.Name = "txtHeaderValue8"
        Me.txtHeaderValue8.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue8.TabIndex = 23
        Me.txtHeaderValue8.Visible = False
        '
        'lblHeaderName8
        '
        Me.lblHeaderName8.Location = New System.Drawing.Point(13, 209)
        Me.lblHeaderName8.Name = "lblHeaderName8"
        Me.lblHeaderName8.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName8.TabIndex = 22
        Me.lblHeaderName8.Visible = False
        '
        'txtHeaderValue7
        '
        Me.txtHeaderValue7.Location = New System.Drawing.Point(202, 180)
        Me.txtHeaderValue7.Name = "txtHeaderValue7"
        Me.txtHeaderValue7.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue7.TabIndex = 21
        Me.txtHeaderValue7.Visible = False
        '
        'lblHeaderName7
        '
        Me.lblHeaderName7.Location = New System.Drawing.Point(13, 183)
        Me.lblHeaderName7.Name = "lblHeaderName7"
        Me.lblHeaderName7.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName7.TabIndex = 20
        Me.lblHeaderName7.Visible = False
        '
        'txtHeaderValue6
        '
        Me.txtHeaderValue6.Location = New System.Drawing.Point(202, 154)
        Me.txtHeaderValue6.Name = "txtHeaderValue6"
        Me.txtHeaderValue6.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue6.TabIndex = 19
        Me.txtHeaderValue6.Visible = False
        '
        'lblHeaderName6
        '
        Me.lblHeaderName6.Location = New System.Drawing.Point(13, 157)
        Me.lblHeaderName6.Name = "lblHeaderName6"
        Me.lblHeaderName6.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName6.TabIndex = 18
        Me.lblHeaderName6.Visible = False
        '
        'txtHeaderValue5
        '
        Me.txtHeaderValue5.Location = New System.Drawing.Point(202, 128)
        Me.txtHeaderValue5.Name = "txtHeaderValue5"
        Me.txtHeaderValue5.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue5.TabIndex = 17
        Me.txtHeaderValue5.Visible = False
        '
        'lblHeaderName5
        '
        Me.lblHeaderName5.Location = New System.Drawing.Point(13, 131)
        Me.lblHeaderName5.Name = "lblHeaderName5"
        Me.lblHeaderName5.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName5.TabIndex = 16
        Me.lblHeaderName5.Visible = False
        '
        'txtHeaderValue4
        '
        Me.txtHeaderValue4.Location = New System.Drawing.Point(202, 102)
        Me.txtHeaderValue4.Name = "txtHeaderValue4"
        Me.txtHeaderValue4.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue4.TabIndex = 15
        Me.txtHeaderValue4.Visible = False
        '
        'lblHeaderName4
        '
        Me.lblHeaderName4.Location = New System.Drawing.Point(13, 105)
        Me.lblHeaderName4.Name = "lblHeaderName4"
        Me.lblHeaderName4.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName4.TabIndex = 14
        Me.lblHeaderName4.Visible = False
        '
        'txtHeaderValue3
        '
        Me.txtHeaderValue3.Location = New System.Drawing.Point(202, 74)
        Me.txtHeaderValue3.Name = "txtHeaderValue3"
        Me.txtHeaderValue3.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue3.TabIndex = 13
        Me.txtHeaderValue3.Visible = False
        '
        'lblHeaderName3
        '
        Me.lblHeaderName3.Location = New System.Drawing.Point(13, 77)
        Me.lblHeaderName3.Name = "lblHeaderName3"
        Me.lblHeaderName3.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName3.TabIndex = 12
        Me.lblHeaderName3.Visible = False
        '
        'txtHeaderValue2
        '
        Me.txtHeaderValue2.Location = New System.Drawing.Point(202, 48)
        Me.txtHeaderValue2.Name = "txtHeaderValue2"
        Me.txtHeaderValue2.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue2.TabIndex = 11
        Me.txtHeaderValue2.Visible = False
        '
        'lblHeaderName2
        '
        Me.lblHeaderName2.Location = New System.Drawing.Point(13, 51)
        Me.lblHeaderName2.Name = "lblHeaderName2"
        Me.lblHeaderName2.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName2.TabIndex = 10
        Me.lblHeaderName2.Visible = False
        '
        'txtHeaderValue1
        '
        Me.txtHeaderValue1.Location = New System.Drawing.Point(202, 22)
        Me.txtHeaderValue1.Name = "txtHeaderValue1"
        Me.txtHeaderValue1.Size = New System.Drawing.Size(230, 20)
        Me.txtHeaderValue1.TabIndex = 9
        Me.txtHeaderValue1.Visible = False
        '
        'lblHeaderName1
        '
        Me.lblHeaderName1.Location = New System.Drawing.Point(13, 25)
        Me.lblHeaderName1.Name = "lblHeaderName1"
        Me.lblHeaderName1.Size = New System.Drawing.Size(183, 13)
        Me.lblHeaderName1.TabIndex = 8
        Me.lblHeaderName1.Visible = False
        '
        'grpReportMainHeaders
        '
        Me.grpReportMainHeaders.Controls.Add(Me.txtCurrentDateTime)
        Me.grpReportMainHeaders.Controls.Add(Me.lblDate)
        Me.grpReportMainHeaders.Controls.Add(Me.txtApplicationNameValue)
        Me.grpReportMainHeaders.Controls.Add(Me.lblApplicationName)
        Me.grpReportMainHeaders.Location = New System.Drawing.Point(3, 3)
        Me.grpReportMainHeaders.Name = "grpReportMainHeaders"
        Me.grpReportMainHeaders.Size = New System.Drawing.Size(439, 73)
        Me.grpReportMainHeaders.TabIndex = 2
        Me.grpReportMainHeaders.TabStop = False
        Me.grpReportMainHeaders.Text = "Report Headers"
        '
        'txtCurrentDateTime
        '
        Me.txtCurrentDateTime.Location = New System.Drawing.Point(117, 43)
        Me.txtCurrentDateTime.Name = "txtCurrentDateTime"
        Me.txtCurrentDateTime.ReadOnly = True
        Me.txtCurrentDateTime.Size = New System.Drawing.Size(315, 20)
        Me.txtCurrentDateTime.TabIndex = 6
        Me.txtCurrentDateTime.TabStop = False
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(9, 43)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(183, 13)
        Me.lblDate.TabIndex = 5
        Me.lblDate.Text = "Date: "
        '
        'txtApplicationNameValue
        '
        Me.txtApplicationNameValue.Location = New System.Drawing.Point(117, 15)
        Me.txtApplicationNameValue.Name = "txtApplicationNameValue"
        Me.txtApplicationNameValue.ReadOnly = True
        Me.txtApplicationNameValue.Size = New System.Drawing.Size(315, 20)
        Me.txtApplicationNameValue.TabIndex = 4
        Me.txtApplicationNameValue.TabStop = False
        '
        'lblApplicationName
        '
        Me.lblApplicationName.Location = New System.Drawing.Point(9, 18)
        Me.lblApplicationName.Name = "lblApplicationName"
        Me.lblApplicationName.Size = New System.Drawing.Size(183, 13)
        Me.lblApplicationName.TabIndex = 3
        Me.lblApplicationName.Text = "Application Name:"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(142, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(256, 20)
        Me.TextBox1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Application Name:"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(142, 46)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(200, 20)
        Me.DateTimePicker1.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Date:"
        '
        'ImgLstChartSubtypeBar
        '
        Me.ImgLstChartSubtypeBar.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeBar.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeBar.Images.SetKeyName(0, "simple.bmp")
        Me.ImgLstChartSubtypeBar.Images.SetKeyName(1, "stacked.bmp")
        Me.ImgLstChartSubtypeBar.Images.SetKeyName(2, "percent stacked.bmp")
        '
        'ImgLstChartSubtypeLine
        '
        Me.ImgLstChartSubtypeLine.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeLine.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeLine.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeLine.Images.SetKeyName(0, "line.bmp")
        Me.ImgLstChartSubtypeLine.Images.SetKeyName(1, "smooth line.bmp")
        '
        'ImgLstChartSubtypePie
        '
        Me.ImgLstChartSubtypePie.ImageStream = CType(resources.GetObject("ImgLstChartSubtypePie.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypePie.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypePie.Images.SetKeyName(0, "pie.bmp")
        Me.ImgLstChartSubtypePie.Images.SetKeyName(1, "exploded.bmp")
        '
        'ImgLstChartSubtypeXyScatter
        '
        Me.ImgLstChartSubtypeXyScatter.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeXyScatter.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeXyScatter.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeXyScatter.Images.SetKeyName(0, "scatter.bmp")
        Me.ImgLstChartSubtypeXyScatter.Images.SetKeyName(1, "scatter line.bmp")
        Me.ImgLstChartSubtypeXyScatter.Images.SetKeyName(2, "scatter smooth line.bmp")
        '
        'ImgLstChartSubtypeBubble
        '
        Me.ImgLstChartSubtypeBubble.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeBubble.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeBubble.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeBubble.Images.SetKeyName(0, "bubble.bmp")
        '
        'ImgLstChartSubtypeArea
        '
        Me.ImgLstChartSubtypeArea.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeArea.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeArea.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeArea.Images.SetKeyName(0, "area.bmp")
        Me.ImgLstChartSubtypeArea.Images.SetKeyName(1, "stacked area.bmp")
        Me.ImgLstChartSubtypeArea.Images.SetKeyName(2, "percent stacked.bmp")
        '
        'ImgLstChartSubtypeDoughnut
        '
        Me.ImgLstChartSubtypeDoughnut.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeDoughnut.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeDoughnut.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeDoughnut.Images.SetKeyName(0, "doughnut.bmp")
        Me.ImgLstChartSubtypeDoughnut.Images.SetKeyName(1, "doughnut exploded.bmp")
        '
        'ImgLstChartSubtypeStock
        '
        Me.ImgLstChartSubtypeStock.ImageStream = CType(resources.GetObject("ImgLstChartSubtypeStock.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstChartSubtypeStock.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstChartSubtypeStock.Images.SetKeyName(0, "high low close.bmp")
        Me.ImgLstChartSubtypeStock.Images.SetKeyName(1, "open high low close.bmp")
        Me.ImgLstChartSubtypeStock.Images.SetKeyName(2, "candlestick.bmp")
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ReportSettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(464, 447)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(444, 446)
        Me.Name = "ReportSettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Report Settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.tbsReportSettings.ResumeLayout(False)
        Me.tabTable.ResumeLayout(False)
        Me.tabTable.PerformLayout()
        Me.grpSorting.ResumeLayout(False)
        Me.grpSorting.PerformLayout()
        Me.grpColumnSettings.ResumeLayout(False)
        Me.grpColumnSettings.PerformLayout()
        CType(Me.UDColumnWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTableColumnHeaders.ResumeLayout(False)
        Me.grpTableColumnHeaders.PerformLayout()
        Me.tabHeader.ResumeLayout(False)
        Me.grpReportSubHeaders.ResumeLayout(False)
        Me.grpReportSubHeaders.PerformLayout()
        Me.grpReportMainHeaders.ResumeLayout(False)
        Me.grpReportMainHeaders.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tbsReportSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabHeader As System.Windows.Forms.TabPage
    Friend WithEvents tabTable As System.Windows.Forms.TabPage
    Friend WithEvents lblColumnName As System.Windows.Forms.Label
    Friend WithEvents cmbColumnNames As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents grpReportMainHeaders As System.Windows.Forms.GroupBox
    Friend WithEvents txtCurrentDateTime As System.Windows.Forms.TextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents txtApplicationNameValue As System.Windows.Forms.TextBox
    Friend WithEvents lblApplicationName As System.Windows.Forms.Label
    Friend WithEvents grpReportSubHeaders As System.Windows.Forms.GroupBox
    Friend WithEvents txtHeaderValue10 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName10 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue9 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName9 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue8 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName8 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue7 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName7 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue6 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName6 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue5 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName5 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue4 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName4 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue3 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName3 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue2 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName2 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderValue1 As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderName1 As System.Windows.Forms.Label
    Friend WithEvents grpTableColumnHeaders As System.Windows.Forms.GroupBox
    Friend WithEvents chkTableHeaderVisibleWhenScrolling As System.Windows.Forms.CheckBox
    Friend WithEvents chkRepeatTableHeaderRowsOnEachPage As System.Windows.Forms.CheckBox
    Friend WithEvents grpColumnSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtColumnWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblInInches As System.Windows.Forms.Label
    Friend WithEvents UDColumnWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents chkMergeCells As System.Windows.Forms.CheckBox
    Friend WithEvents grpSorting As System.Windows.Forms.GroupBox
    Friend WithEvents lblSortDirection As System.Windows.Forms.Label
    Friend WithEvents rdbtnDescending As System.Windows.Forms.RadioButton
    Friend WithEvents rdbtnAscending As System.Windows.Forms.RadioButton
    Friend WithEvents chkSortOnThisColumn As System.Windows.Forms.CheckBox
    Friend WithEvents btnApplyThisColumnSettingForAllColumns As System.Windows.Forms.Button
    Friend WithEvents btnSelectColumns As System.Windows.Forms.Button
    Friend WithEvents chkHideRepeatedValues As System.Windows.Forms.CheckBox
    Friend WithEvents ImgLstChartType As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubTypeColumn As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeBar As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeLine As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypePie As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeXyScatter As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeBubble As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeArea As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeDoughnut As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstChartSubtypeStock As System.Windows.Forms.ImageList
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
End Namespace
