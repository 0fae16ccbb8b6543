Partial Class FrmReportPage
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmReportPage))
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.NupPaperRowsSpace = New System.Windows.Forms.NumericUpDown
        Me.NupPaperColsSpace = New System.Windows.Forms.NumericUpDown
        Me.NupPaperRows = New System.Windows.Forms.NumericUpDown
        Me.NupPaperCols = New System.Windows.Forms.NumericUpDown
        Me.lblPaperRowsSpace = New System.Windows.Forms.Label
        Me.lblPaperRows = New System.Windows.Forms.Label
        Me.lblPaperColsSpace = New System.Windows.Forms.Label
        Me.lblPaperCols = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.PicPaperLandscape = New System.Windows.Forms.PictureBox
        Me.RadPaperLandscape2 = New System.Windows.Forms.RadioButton
        Me.RadPaperLandscape1 = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.NupPaperMarginsBottom = New System.Windows.Forms.NumericUpDown
        Me.NupPaperMarginsRight = New System.Windows.Forms.NumericUpDown
        Me.NupPaperMarginsTop = New System.Windows.Forms.NumericUpDown
        Me.NupPaperMarginsLeft = New System.Windows.Forms.NumericUpDown
        Me.lblPaperMarginsBottom = New System.Windows.Forms.Label
        Me.lblPaperMarginsTop = New System.Windows.Forms.Label
        Me.lblPaperMarginsRight = New System.Windows.Forms.Label
        Me.lblPaperMarginsLeft = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cobPaperName = New System.Windows.Forms.ComboBox
        Me.cobPaperKind = New System.Windows.Forms.ComboBox
        Me.NupPaperHeight = New System.Windows.Forms.NumericUpDown
        Me.NupPaperWidth = New System.Windows.Forms.NumericUpDown
        Me.cobPrinterName = New System.Windows.Forms.ComboBox
        Me.lblPaperHeight = New System.Windows.Forms.Label
        Me.lblPaperWidth = New System.Windows.Forms.Label
        Me.lblPaperName = New System.Windows.Forms.Label
        Me.lblPaperKind = New System.Windows.Forms.Label
        Me.lblPrintName = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.chbPaperFooterIsNearGrid = New System.Windows.Forms.CheckBox
        Me.NupRowHeightMTitle = New System.Windows.Forms.NumericUpDown
        Me.NupRowSpaceGrid = New System.Windows.Forms.NumericUpDown
        Me.NupRowSpaceHeader = New System.Windows.Forms.NumericUpDown
        Me.NupRowSpaceSubTitle = New System.Windows.Forms.NumericUpDown
        Me.NupRowSpaceTitle = New System.Windows.Forms.NumericUpDown
        Me.NupRowHeightMFooter = New System.Windows.Forms.NumericUpDown
        Me.NupRowHeightMGrid = New System.Windows.Forms.NumericUpDown
        Me.NupRowHeightMHeader = New System.Windows.Forms.NumericUpDown
        Me.NupRowHeightMSubTitle = New System.Windows.Forms.NumericUpDown
        Me.lblRowSpaceGrid = New System.Windows.Forms.Label
        Me.lblRowSpaceHeader = New System.Windows.Forms.Label
        Me.lblRowSpaceSubTitle = New System.Windows.Forms.Label
        Me.lblRowSpaceTitle = New System.Windows.Forms.Label
        Me.btnFooter = New System.Windows.Forms.Button
        Me.btnGrid = New System.Windows.Forms.Button
        Me.btnHeader = New System.Windows.Forms.Button
        Me.btnSubTitle = New System.Windows.Forms.Button
        Me.btnTitle = New System.Windows.Forms.Button
        Me.txtPageName = New System.Windows.Forms.TextBox
        Me.txtFontGrid = New System.Windows.Forms.TextBox
        Me.txtFontHeader = New System.Windows.Forms.TextBox
        Me.txtFontSubTitle = New System.Windows.Forms.TextBox
        Me.txtFontTitle = New System.Windows.Forms.TextBox
        Me.ChbPageNumber = New System.Windows.Forms.CheckBox
        Me.txtFontFooter = New System.Windows.Forms.TextBox
        Me.lblPageName = New System.Windows.Forms.Label
        Me.lblRowHeightMFooter = New System.Windows.Forms.Label
        Me.lblRowHeightMGrid = New System.Windows.Forms.Label
        Me.lblRowHeightMHeader = New System.Windows.Forms.Label
        Me.lblRowHeightMSubTitle = New System.Windows.Forms.Label
        Me.lblFontFooter = New System.Windows.Forms.Label
        Me.lblFontGrid = New System.Windows.Forms.Label
        Me.lblFontHeader = New System.Windows.Forms.Label
        Me.lblFontSubTitle = New System.Windows.Forms.Label
        Me.lblRowHeightMTitle = New System.Windows.Forms.Label
        Me.lblFontTitle = New System.Windows.Forms.Label
        Me.cmdOk = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.NupFooterLineWidth = New System.Windows.Forms.NumericUpDown
        Me.NupHeaderLineWidth = New System.Windows.Forms.NumericUpDown
        Me.lblFooterLineWidth = New System.Windows.Forms.Label
        Me.lblHeaderLineWidth = New System.Windows.Forms.Label
        Me.NupGridBorderLineWidth = New System.Windows.Forms.NumericUpDown
        Me.NupGridLineWidth = New System.Windows.Forms.NumericUpDown
        Me.LblGridBorderLineWidth = New System.Windows.Forms.Label
        Me.LblGridLineWidth = New System.Windows.Forms.Label
        Me.cmdApply = New System.Windows.Forms.Button
        Me.chbisPDNeedSave = New System.Windows.Forms.CheckBox
        Me.GroupBox4.SuspendLayout()
        CType(Me.NupPaperRowsSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperColsSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperRows, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperCols, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.NupPaperMarginsBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperMarginsRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperMarginsTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperMarginsLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NupPaperHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupPaperWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        CType(Me.NupRowHeightMTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowSpaceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowSpaceHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowSpaceSubTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowSpaceTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowHeightMFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowHeightMGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowHeightMHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupRowHeightMSubTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        CType(Me.NupFooterLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupHeaderLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupGridBorderLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupGridLineWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.NupPaperRowsSpace)
        Me.GroupBox4.Controls.Add(Me.NupPaperColsSpace)
        Me.GroupBox4.Controls.Add(Me.NupPaperRows)
        Me.GroupBox4.Controls.Add(Me.NupPaperCols)
        Me.GroupBox4.Controls.Add(Me.lblPaperRowsSpace)
        Me.GroupBox4.Controls.Add(Me.lblPaperRows)
        Me.GroupBox4.Controls.Add(Me.lblPaperColsSpace)
        Me.GroupBox4.Controls.Add(Me.lblPaperCols)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(8, 184)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(296, 80)
        Me.GroupBox4.TabIndex = 16
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "打印标签"
        '
        'NupPaperRowsSpace
        '
        Me.NupPaperRowsSpace.DecimalPlaces = 2
        Me.NupPaperRowsSpace.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperRowsSpace.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperRowsSpace.Location = New System.Drawing.Point(220, 48)
        Me.NupPaperRowsSpace.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperRowsSpace.Name = "NupPaperRowsSpace"
        Me.NupPaperRowsSpace.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperRowsSpace.TabIndex = 14
        Me.NupPaperRowsSpace.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperColsSpace
        '
        Me.NupPaperColsSpace.DecimalPlaces = 2
        Me.NupPaperColsSpace.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperColsSpace.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperColsSpace.Location = New System.Drawing.Point(220, 19)
        Me.NupPaperColsSpace.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperColsSpace.Name = "NupPaperColsSpace"
        Me.NupPaperColsSpace.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperColsSpace.TabIndex = 13
        Me.NupPaperColsSpace.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperRows
        '
        Me.NupPaperRows.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperRows.Location = New System.Drawing.Point(66, 48)
        Me.NupPaperRows.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupPaperRows.Name = "NupPaperRows"
        Me.NupPaperRows.Size = New System.Drawing.Size(62, 23)
        Me.NupPaperRows.TabIndex = 12
        Me.NupPaperRows.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperCols
        '
        Me.NupPaperCols.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperCols.Location = New System.Drawing.Point(66, 19)
        Me.NupPaperCols.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupPaperCols.Name = "NupPaperCols"
        Me.NupPaperCols.Size = New System.Drawing.Size(62, 23)
        Me.NupPaperCols.TabIndex = 11
        Me.NupPaperCols.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPaperRowsSpace
        '
        Me.lblPaperRowsSpace.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperRowsSpace.Location = New System.Drawing.Point(132, 51)
        Me.lblPaperRowsSpace.Name = "lblPaperRowsSpace"
        Me.lblPaperRowsSpace.Size = New System.Drawing.Size(88, 16)
        Me.lblPaperRowsSpace.TabIndex = 3
        Me.lblPaperRowsSpace.Text = "行间距(CM):"
        '
        'lblPaperRows
        '
        Me.lblPaperRows.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperRows.Location = New System.Drawing.Point(8, 51)
        Me.lblPaperRows.Name = "lblPaperRows"
        Me.lblPaperRows.Size = New System.Drawing.Size(56, 16)
        Me.lblPaperRows.TabIndex = 2
        Me.lblPaperRows.Text = "总行数:"
        '
        'lblPaperColsSpace
        '
        Me.lblPaperColsSpace.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperColsSpace.Location = New System.Drawing.Point(132, 22)
        Me.lblPaperColsSpace.Name = "lblPaperColsSpace"
        Me.lblPaperColsSpace.Size = New System.Drawing.Size(88, 16)
        Me.lblPaperColsSpace.TabIndex = 1
        Me.lblPaperColsSpace.Text = "列间距(CM):"
        '
        'lblPaperCols
        '
        Me.lblPaperCols.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperCols.Location = New System.Drawing.Point(8, 22)
        Me.lblPaperCols.Name = "lblPaperCols"
        Me.lblPaperCols.Size = New System.Drawing.Size(56, 16)
        Me.lblPaperCols.TabIndex = 0
        Me.lblPaperCols.Text = "总列数:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.PicPaperLandscape)
        Me.GroupBox2.Controls.Add(Me.RadPaperLandscape2)
        Me.GroupBox2.Controls.Add(Me.RadPaperLandscape1)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(9, 96)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(199, 80)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "打印方向"
        '
        'PicPaperLandscape
        '
        Me.PicPaperLandscape.BackgroundImage = CType(resources.GetObject("PicPaperLandscape.BackgroundImage"), System.Drawing.Image)
        Me.PicPaperLandscape.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicPaperLandscape.Image = CType(resources.GetObject("PicPaperLandscape.Image"), System.Drawing.Image)
        Me.PicPaperLandscape.Location = New System.Drawing.Point(82, 8)
        Me.PicPaperLandscape.Name = "PicPaperLandscape"
        Me.PicPaperLandscape.Size = New System.Drawing.Size(100, 70)
        Me.PicPaperLandscape.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PicPaperLandscape.TabIndex = 4
        Me.PicPaperLandscape.TabStop = False
        '
        'RadPaperLandscape2
        '
        Me.RadPaperLandscape2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadPaperLandscape2.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.RadPaperLandscape2.Location = New System.Drawing.Point(8, 51)
        Me.RadPaperLandscape2.Name = "RadPaperLandscape2"
        Me.RadPaperLandscape2.Size = New System.Drawing.Size(48, 16)
        Me.RadPaperLandscape2.TabIndex = 6
        Me.RadPaperLandscape2.Text = "横向"
        '
        'RadPaperLandscape1
        '
        Me.RadPaperLandscape1.Checked = True
        Me.RadPaperLandscape1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadPaperLandscape1.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.RadPaperLandscape1.Location = New System.Drawing.Point(8, 22)
        Me.RadPaperLandscape1.Name = "RadPaperLandscape1"
        Me.RadPaperLandscape1.Size = New System.Drawing.Size(56, 16)
        Me.RadPaperLandscape1.TabIndex = 5
        Me.RadPaperLandscape1.TabStop = True
        Me.RadPaperLandscape1.Text = "纵向"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.NupPaperMarginsBottom)
        Me.GroupBox3.Controls.Add(Me.NupPaperMarginsRight)
        Me.GroupBox3.Controls.Add(Me.NupPaperMarginsTop)
        Me.GroupBox3.Controls.Add(Me.NupPaperMarginsLeft)
        Me.GroupBox3.Controls.Add(Me.lblPaperMarginsBottom)
        Me.GroupBox3.Controls.Add(Me.lblPaperMarginsTop)
        Me.GroupBox3.Controls.Add(Me.lblPaperMarginsRight)
        Me.GroupBox3.Controls.Add(Me.lblPaperMarginsLeft)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(216, 96)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(350, 80)
        Me.GroupBox3.TabIndex = 18
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "打印页边距(厘米)"
        '
        'NupPaperMarginsBottom
        '
        Me.NupPaperMarginsBottom.DecimalPlaces = 2
        Me.NupPaperMarginsBottom.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperMarginsBottom.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperMarginsBottom.Location = New System.Drawing.Point(161, 50)
        Me.NupPaperMarginsBottom.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperMarginsBottom.Name = "NupPaperMarginsBottom"
        Me.NupPaperMarginsBottom.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperMarginsBottom.TabIndex = 10
        Me.NupPaperMarginsBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperMarginsRight
        '
        Me.NupPaperMarginsRight.DecimalPlaces = 2
        Me.NupPaperMarginsRight.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperMarginsRight.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperMarginsRight.Location = New System.Drawing.Point(274, 31)
        Me.NupPaperMarginsRight.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperMarginsRight.Name = "NupPaperMarginsRight"
        Me.NupPaperMarginsRight.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperMarginsRight.TabIndex = 8
        Me.NupPaperMarginsRight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperMarginsTop
        '
        Me.NupPaperMarginsTop.DecimalPlaces = 2
        Me.NupPaperMarginsTop.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperMarginsTop.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperMarginsTop.Location = New System.Drawing.Point(161, 13)
        Me.NupPaperMarginsTop.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperMarginsTop.Name = "NupPaperMarginsTop"
        Me.NupPaperMarginsTop.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperMarginsTop.TabIndex = 9
        Me.NupPaperMarginsTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperMarginsLeft
        '
        Me.NupPaperMarginsLeft.DecimalPlaces = 2
        Me.NupPaperMarginsLeft.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperMarginsLeft.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperMarginsLeft.Location = New System.Drawing.Point(47, 31)
        Me.NupPaperMarginsLeft.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperMarginsLeft.Name = "NupPaperMarginsLeft"
        Me.NupPaperMarginsLeft.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperMarginsLeft.TabIndex = 7
        Me.NupPaperMarginsLeft.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPaperMarginsBottom
        '
        Me.lblPaperMarginsBottom.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperMarginsBottom.Location = New System.Drawing.Point(120, 53)
        Me.lblPaperMarginsBottom.Name = "lblPaperMarginsBottom"
        Me.lblPaperMarginsBottom.Size = New System.Drawing.Size(46, 16)
        Me.lblPaperMarginsBottom.TabIndex = 3
        Me.lblPaperMarginsBottom.Text = "下边:"
        '
        'lblPaperMarginsTop
        '
        Me.lblPaperMarginsTop.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperMarginsTop.Location = New System.Drawing.Point(120, 16)
        Me.lblPaperMarginsTop.Name = "lblPaperMarginsTop"
        Me.lblPaperMarginsTop.Size = New System.Drawing.Size(46, 16)
        Me.lblPaperMarginsTop.TabIndex = 2
        Me.lblPaperMarginsTop.Text = "上边:"
        '
        'lblPaperMarginsRight
        '
        Me.lblPaperMarginsRight.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperMarginsRight.Location = New System.Drawing.Point(234, 34)
        Me.lblPaperMarginsRight.Name = "lblPaperMarginsRight"
        Me.lblPaperMarginsRight.Size = New System.Drawing.Size(46, 16)
        Me.lblPaperMarginsRight.TabIndex = 1
        Me.lblPaperMarginsRight.Text = "右边:"
        '
        'lblPaperMarginsLeft
        '
        Me.lblPaperMarginsLeft.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperMarginsLeft.Location = New System.Drawing.Point(7, 34)
        Me.lblPaperMarginsLeft.Name = "lblPaperMarginsLeft"
        Me.lblPaperMarginsLeft.Size = New System.Drawing.Size(42, 16)
        Me.lblPaperMarginsLeft.TabIndex = 0
        Me.lblPaperMarginsLeft.Text = "左边:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cobPaperName)
        Me.GroupBox1.Controls.Add(Me.cobPaperKind)
        Me.GroupBox1.Controls.Add(Me.NupPaperHeight)
        Me.GroupBox1.Controls.Add(Me.NupPaperWidth)
        Me.GroupBox1.Controls.Add(Me.cobPrinterName)
        Me.GroupBox1.Controls.Add(Me.lblPaperHeight)
        Me.GroupBox1.Controls.Add(Me.lblPaperWidth)
        Me.GroupBox1.Controls.Add(Me.lblPaperName)
        Me.GroupBox1.Controls.Add(Me.lblPaperKind)
        Me.GroupBox1.Controls.Add(Me.lblPrintName)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(558, 80)
        Me.GroupBox1.TabIndex = 19
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "打印机"
        '
        'cobPaperName
        '
        Me.cobPaperName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cobPaperName.Location = New System.Drawing.Point(376, 16)
        Me.cobPaperName.Name = "cobPaperName"
        Me.cobPaperName.Size = New System.Drawing.Size(172, 22)
        Me.cobPaperName.TabIndex = 2
        '
        'cobPaperKind
        '
        Me.cobPaperKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cobPaperKind.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cobPaperKind.Location = New System.Drawing.Point(80, 48)
        Me.cobPaperKind.Name = "cobPaperKind"
        Me.cobPaperKind.Size = New System.Drawing.Size(216, 22)
        Me.cobPaperKind.TabIndex = 1
        '
        'NupPaperHeight
        '
        Me.NupPaperHeight.DecimalPlaces = 2
        Me.NupPaperHeight.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperHeight.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperHeight.Location = New System.Drawing.Point(482, 48)
        Me.NupPaperHeight.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperHeight.Name = "NupPaperHeight"
        Me.NupPaperHeight.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperHeight.TabIndex = 4
        Me.NupPaperHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupPaperWidth
        '
        Me.NupPaperWidth.DecimalPlaces = 2
        Me.NupPaperWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupPaperWidth.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupPaperWidth.Location = New System.Drawing.Point(376, 48)
        Me.NupPaperWidth.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupPaperWidth.Name = "NupPaperWidth"
        Me.NupPaperWidth.Size = New System.Drawing.Size(66, 23)
        Me.NupPaperWidth.TabIndex = 3
        Me.NupPaperWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cobPrinterName
        '
        Me.cobPrinterName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cobPrinterName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cobPrinterName.Location = New System.Drawing.Point(80, 16)
        Me.cobPrinterName.Name = "cobPrinterName"
        Me.cobPrinterName.Size = New System.Drawing.Size(216, 22)
        Me.cobPrinterName.TabIndex = 0
        '
        'lblPaperHeight
        '
        Me.lblPaperHeight.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperHeight.Location = New System.Drawing.Point(444, 51)
        Me.lblPaperHeight.Name = "lblPaperHeight"
        Me.lblPaperHeight.Size = New System.Drawing.Size(46, 16)
        Me.lblPaperHeight.TabIndex = 19
        Me.lblPaperHeight.Text = "高度:"
        '
        'lblPaperWidth
        '
        Me.lblPaperWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperWidth.Location = New System.Drawing.Point(308, 51)
        Me.lblPaperWidth.Name = "lblPaperWidth"
        Me.lblPaperWidth.Size = New System.Drawing.Size(75, 16)
        Me.lblPaperWidth.TabIndex = 18
        Me.lblPaperWidth.Text = "宽度(CM):"
        '
        'lblPaperName
        '
        Me.lblPaperName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperName.Location = New System.Drawing.Point(309, 19)
        Me.lblPaperName.Name = "lblPaperName"
        Me.lblPaperName.Size = New System.Drawing.Size(75, 16)
        Me.lblPaperName.TabIndex = 17
        Me.lblPaperName.Text = "纸张名称:"
        '
        'lblPaperKind
        '
        Me.lblPaperKind.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPaperKind.Location = New System.Drawing.Point(8, 51)
        Me.lblPaperKind.Name = "lblPaperKind"
        Me.lblPaperKind.Size = New System.Drawing.Size(72, 16)
        Me.lblPaperKind.TabIndex = 16
        Me.lblPaperKind.Text = "纸张类型:"
        '
        'lblPrintName
        '
        Me.lblPrintName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPrintName.Location = New System.Drawing.Point(8, 19)
        Me.lblPrintName.Name = "lblPrintName"
        Me.lblPrintName.Size = New System.Drawing.Size(72, 16)
        Me.lblPrintName.TabIndex = 28
        Me.lblPrintName.Text = "打印机名:"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chbPaperFooterIsNearGrid)
        Me.GroupBox5.Controls.Add(Me.NupRowHeightMTitle)
        Me.GroupBox5.Controls.Add(Me.NupRowSpaceGrid)
        Me.GroupBox5.Controls.Add(Me.NupRowSpaceHeader)
        Me.GroupBox5.Controls.Add(Me.NupRowSpaceSubTitle)
        Me.GroupBox5.Controls.Add(Me.NupRowSpaceTitle)
        Me.GroupBox5.Controls.Add(Me.NupRowHeightMFooter)
        Me.GroupBox5.Controls.Add(Me.NupRowHeightMGrid)
        Me.GroupBox5.Controls.Add(Me.NupRowHeightMHeader)
        Me.GroupBox5.Controls.Add(Me.NupRowHeightMSubTitle)
        Me.GroupBox5.Controls.Add(Me.lblRowSpaceGrid)
        Me.GroupBox5.Controls.Add(Me.lblRowSpaceHeader)
        Me.GroupBox5.Controls.Add(Me.lblRowSpaceSubTitle)
        Me.GroupBox5.Controls.Add(Me.lblRowSpaceTitle)
        Me.GroupBox5.Controls.Add(Me.btnFooter)
        Me.GroupBox5.Controls.Add(Me.btnGrid)
        Me.GroupBox5.Controls.Add(Me.btnHeader)
        Me.GroupBox5.Controls.Add(Me.btnSubTitle)
        Me.GroupBox5.Controls.Add(Me.btnTitle)
        Me.GroupBox5.Controls.Add(Me.txtPageName)
        Me.GroupBox5.Controls.Add(Me.txtFontGrid)
        Me.GroupBox5.Controls.Add(Me.txtFontHeader)
        Me.GroupBox5.Controls.Add(Me.txtFontSubTitle)
        Me.GroupBox5.Controls.Add(Me.txtFontTitle)
        Me.GroupBox5.Controls.Add(Me.ChbPageNumber)
        Me.GroupBox5.Controls.Add(Me.txtFontFooter)
        Me.GroupBox5.Controls.Add(Me.lblPageName)
        Me.GroupBox5.Controls.Add(Me.lblRowHeightMFooter)
        Me.GroupBox5.Controls.Add(Me.lblRowHeightMGrid)
        Me.GroupBox5.Controls.Add(Me.lblRowHeightMHeader)
        Me.GroupBox5.Controls.Add(Me.lblRowHeightMSubTitle)
        Me.GroupBox5.Controls.Add(Me.lblFontFooter)
        Me.GroupBox5.Controls.Add(Me.lblFontGrid)
        Me.GroupBox5.Controls.Add(Me.lblFontHeader)
        Me.GroupBox5.Controls.Add(Me.lblFontSubTitle)
        Me.GroupBox5.Controls.Add(Me.lblRowHeightMTitle)
        Me.GroupBox5.Controls.Add(Me.lblFontTitle)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.GroupBox5.Location = New System.Drawing.Point(8, 272)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(558, 208)
        Me.GroupBox5.TabIndex = 20
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "页面属性"
        '
        'chbPaperFooterIsNearGrid
        '
        Me.chbPaperFooterIsNearGrid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbPaperFooterIsNearGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chbPaperFooterIsNearGrid.Location = New System.Drawing.Point(437, 144)
        Me.chbPaperFooterIsNearGrid.Name = "chbPaperFooterIsNearGrid"
        Me.chbPaperFooterIsNearGrid.Size = New System.Drawing.Size(112, 24)
        Me.chbPaperFooterIsNearGrid.TabIndex = 39
        Me.chbPaperFooterIsNearGrid.Text = "页脚紧贴表格"
        '
        'NupRowHeightMTitle
        '
        Me.NupRowHeightMTitle.DecimalPlaces = 1
        Me.NupRowHeightMTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowHeightMTitle.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupRowHeightMTitle.Location = New System.Drawing.Point(376, 24)
        Me.NupRowHeightMTitle.Maximum = New Decimal(New Integer() {30, 0, 0, 65536})
        Me.NupRowHeightMTitle.Minimum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NupRowHeightMTitle.Name = "NupRowHeightMTitle"
        Me.NupRowHeightMTitle.Size = New System.Drawing.Size(55, 23)
        Me.NupRowHeightMTitle.TabIndex = 30
        Me.NupRowHeightMTitle.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'NupRowSpaceGrid
        '
        Me.NupRowSpaceGrid.DecimalPlaces = 2
        Me.NupRowSpaceGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowSpaceGrid.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupRowSpaceGrid.Location = New System.Drawing.Point(490, 114)
        Me.NupRowSpaceGrid.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupRowSpaceGrid.Name = "NupRowSpaceGrid"
        Me.NupRowSpaceGrid.Size = New System.Drawing.Size(60, 23)
        Me.NupRowSpaceGrid.TabIndex = 37
        Me.NupRowSpaceGrid.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupRowSpaceHeader
        '
        Me.NupRowSpaceHeader.DecimalPlaces = 2
        Me.NupRowSpaceHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowSpaceHeader.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupRowSpaceHeader.Location = New System.Drawing.Point(490, 84)
        Me.NupRowSpaceHeader.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupRowSpaceHeader.Name = "NupRowSpaceHeader"
        Me.NupRowSpaceHeader.Size = New System.Drawing.Size(60, 23)
        Me.NupRowSpaceHeader.TabIndex = 35
        Me.NupRowSpaceHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupRowSpaceSubTitle
        '
        Me.NupRowSpaceSubTitle.DecimalPlaces = 2
        Me.NupRowSpaceSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowSpaceSubTitle.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupRowSpaceSubTitle.Location = New System.Drawing.Point(490, 54)
        Me.NupRowSpaceSubTitle.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupRowSpaceSubTitle.Name = "NupRowSpaceSubTitle"
        Me.NupRowSpaceSubTitle.Size = New System.Drawing.Size(60, 23)
        Me.NupRowSpaceSubTitle.TabIndex = 33
        Me.NupRowSpaceSubTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupRowSpaceTitle
        '
        Me.NupRowSpaceTitle.DecimalPlaces = 2
        Me.NupRowSpaceTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowSpaceTitle.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NupRowSpaceTitle.Location = New System.Drawing.Point(490, 24)
        Me.NupRowSpaceTitle.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NupRowSpaceTitle.Name = "NupRowSpaceTitle"
        Me.NupRowSpaceTitle.Size = New System.Drawing.Size(60, 23)
        Me.NupRowSpaceTitle.TabIndex = 31
        Me.NupRowSpaceTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NupRowHeightMFooter
        '
        Me.NupRowHeightMFooter.DecimalPlaces = 1
        Me.NupRowHeightMFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowHeightMFooter.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupRowHeightMFooter.Location = New System.Drawing.Point(376, 144)
        Me.NupRowHeightMFooter.Maximum = New Decimal(New Integer() {30, 0, 0, 65536})
        Me.NupRowHeightMFooter.Minimum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NupRowHeightMFooter.Name = "NupRowHeightMFooter"
        Me.NupRowHeightMFooter.Size = New System.Drawing.Size(55, 23)
        Me.NupRowHeightMFooter.TabIndex = 38
        Me.NupRowHeightMFooter.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'NupRowHeightMGrid
        '
        Me.NupRowHeightMGrid.DecimalPlaces = 1
        Me.NupRowHeightMGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowHeightMGrid.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupRowHeightMGrid.Location = New System.Drawing.Point(376, 114)
        Me.NupRowHeightMGrid.Maximum = New Decimal(New Integer() {30, 0, 0, 65536})
        Me.NupRowHeightMGrid.Minimum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NupRowHeightMGrid.Name = "NupRowHeightMGrid"
        Me.NupRowHeightMGrid.Size = New System.Drawing.Size(55, 23)
        Me.NupRowHeightMGrid.TabIndex = 36
        Me.NupRowHeightMGrid.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'NupRowHeightMHeader
        '
        Me.NupRowHeightMHeader.DecimalPlaces = 1
        Me.NupRowHeightMHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowHeightMHeader.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupRowHeightMHeader.Location = New System.Drawing.Point(376, 84)
        Me.NupRowHeightMHeader.Maximum = New Decimal(New Integer() {30, 0, 0, 65536})
        Me.NupRowHeightMHeader.Minimum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NupRowHeightMHeader.Name = "NupRowHeightMHeader"
        Me.NupRowHeightMHeader.Size = New System.Drawing.Size(55, 23)
        Me.NupRowHeightMHeader.TabIndex = 34
        Me.NupRowHeightMHeader.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'NupRowHeightMSubTitle
        '
        Me.NupRowHeightMSubTitle.DecimalPlaces = 1
        Me.NupRowHeightMSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupRowHeightMSubTitle.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupRowHeightMSubTitle.Location = New System.Drawing.Point(376, 54)
        Me.NupRowHeightMSubTitle.Maximum = New Decimal(New Integer() {30, 0, 0, 65536})
        Me.NupRowHeightMSubTitle.Minimum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NupRowHeightMSubTitle.Name = "NupRowHeightMSubTitle"
        Me.NupRowHeightMSubTitle.Size = New System.Drawing.Size(55, 23)
        Me.NupRowHeightMSubTitle.TabIndex = 32
        Me.NupRowHeightMSubTitle.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'lblRowSpaceGrid
        '
        Me.lblRowSpaceGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowSpaceGrid.Location = New System.Drawing.Point(434, 117)
        Me.lblRowSpaceGrid.Name = "lblRowSpaceGrid"
        Me.lblRowSpaceGrid.Size = New System.Drawing.Size(58, 16)
        Me.lblRowSpaceGrid.TabIndex = 42
        Me.lblRowSpaceGrid.Text = "下间隔:"
        '
        'lblRowSpaceHeader
        '
        Me.lblRowSpaceHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowSpaceHeader.Location = New System.Drawing.Point(434, 87)
        Me.lblRowSpaceHeader.Name = "lblRowSpaceHeader"
        Me.lblRowSpaceHeader.Size = New System.Drawing.Size(58, 16)
        Me.lblRowSpaceHeader.TabIndex = 40
        Me.lblRowSpaceHeader.Text = "下间隔:"
        '
        'lblRowSpaceSubTitle
        '
        Me.lblRowSpaceSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowSpaceSubTitle.Location = New System.Drawing.Point(434, 57)
        Me.lblRowSpaceSubTitle.Name = "lblRowSpaceSubTitle"
        Me.lblRowSpaceSubTitle.Size = New System.Drawing.Size(58, 16)
        Me.lblRowSpaceSubTitle.TabIndex = 38
        Me.lblRowSpaceSubTitle.Text = "下间隔:"
        '
        'lblRowSpaceTitle
        '
        Me.lblRowSpaceTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowSpaceTitle.Location = New System.Drawing.Point(434, 27)
        Me.lblRowSpaceTitle.Name = "lblRowSpaceTitle"
        Me.lblRowSpaceTitle.Size = New System.Drawing.Size(58, 16)
        Me.lblRowSpaceTitle.TabIndex = 36
        Me.lblRowSpaceTitle.Text = "下间隔:"
        '
        'btnFooter
        '
        Me.btnFooter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnFooter.Location = New System.Drawing.Point(283, 145)
        Me.btnFooter.Name = "btnFooter"
        Me.btnFooter.Size = New System.Drawing.Size(28, 21)
        Me.btnFooter.TabIndex = 29
        Me.btnFooter.Text = "…"
        '
        'btnGrid
        '
        Me.btnGrid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnGrid.Location = New System.Drawing.Point(283, 115)
        Me.btnGrid.Name = "btnGrid"
        Me.btnGrid.Size = New System.Drawing.Size(28, 21)
        Me.btnGrid.TabIndex = 28
        Me.btnGrid.Text = "…"
        '
        'btnHeader
        '
        Me.btnHeader.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnHeader.Location = New System.Drawing.Point(283, 85)
        Me.btnHeader.Name = "btnHeader"
        Me.btnHeader.Size = New System.Drawing.Size(28, 21)
        Me.btnHeader.TabIndex = 27
        Me.btnHeader.Text = "…"
        '
        'btnSubTitle
        '
        Me.btnSubTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnSubTitle.Location = New System.Drawing.Point(283, 55)
        Me.btnSubTitle.Name = "btnSubTitle"
        Me.btnSubTitle.Size = New System.Drawing.Size(28, 21)
        Me.btnSubTitle.TabIndex = 26
        Me.btnSubTitle.Text = "…"
        '
        'btnTitle
        '
        Me.btnTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnTitle.Location = New System.Drawing.Point(283, 25)
        Me.btnTitle.Name = "btnTitle"
        Me.btnTitle.Size = New System.Drawing.Size(28, 21)
        Me.btnTitle.TabIndex = 25
        Me.btnTitle.Text = "…"
        '
        'txtPageName
        '
        Me.txtPageName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtPageName.Location = New System.Drawing.Point(80, 174)
        Me.txtPageName.Name = "txtPageName"
        Me.txtPageName.Size = New System.Drawing.Size(232, 23)
        Me.txtPageName.TabIndex = 24
        Me.txtPageName.Text = ""
        '
        'txtFontGrid
        '
        Me.txtFontGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtFontGrid.Location = New System.Drawing.Point(80, 114)
        Me.txtFontGrid.Name = "txtFontGrid"
        Me.txtFontGrid.Size = New System.Drawing.Size(232, 23)
        Me.txtFontGrid.TabIndex = 22
        Me.txtFontGrid.Text = ""
        '
        'txtFontHeader
        '
        Me.txtFontHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtFontHeader.Location = New System.Drawing.Point(80, 84)
        Me.txtFontHeader.Name = "txtFontHeader"
        Me.txtFontHeader.Size = New System.Drawing.Size(232, 23)
        Me.txtFontHeader.TabIndex = 21
        Me.txtFontHeader.Text = ""
        '
        'txtFontSubTitle
        '
        Me.txtFontSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtFontSubTitle.Location = New System.Drawing.Point(80, 54)
        Me.txtFontSubTitle.Name = "txtFontSubTitle"
        Me.txtFontSubTitle.Size = New System.Drawing.Size(232, 23)
        Me.txtFontSubTitle.TabIndex = 20
        Me.txtFontSubTitle.Text = ""
        '
        'txtFontTitle
        '
        Me.txtFontTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtFontTitle.Location = New System.Drawing.Point(80, 24)
        Me.txtFontTitle.Name = "txtFontTitle"
        Me.txtFontTitle.Size = New System.Drawing.Size(232, 23)
        Me.txtFontTitle.TabIndex = 19
        Me.txtFontTitle.Text = ""
        '
        'ChbPageNumber
        '
        Me.ChbPageNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChbPageNumber.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ChbPageNumber.Location = New System.Drawing.Point(323, 174)
        Me.ChbPageNumber.Name = "ChbPageNumber"
        Me.ChbPageNumber.Size = New System.Drawing.Size(96, 24)
        Me.ChbPageNumber.TabIndex = 40
        Me.ChbPageNumber.Text = "打印页编码"
        '
        'txtFontFooter
        '
        Me.txtFontFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtFontFooter.Location = New System.Drawing.Point(80, 144)
        Me.txtFontFooter.Name = "txtFontFooter"
        Me.txtFontFooter.Size = New System.Drawing.Size(232, 23)
        Me.txtFontFooter.TabIndex = 23
        Me.txtFontFooter.Text = ""
        '
        'lblPageName
        '
        Me.lblPageName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPageName.Location = New System.Drawing.Point(8, 177)
        Me.lblPageName.Name = "lblPageName"
        Me.lblPageName.Size = New System.Drawing.Size(72, 16)
        Me.lblPageName.TabIndex = 10
        Me.lblPageName.Text = "多份页名:"
        '
        'lblRowHeightMFooter
        '
        Me.lblRowHeightMFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowHeightMFooter.Location = New System.Drawing.Point(320, 147)
        Me.lblRowHeightMFooter.Name = "lblRowHeightMFooter"
        Me.lblRowHeightMFooter.Size = New System.Drawing.Size(58, 16)
        Me.lblRowHeightMFooter.TabIndex = 9
        Me.lblRowHeightMFooter.Text = "行高比:"
        '
        'lblRowHeightMGrid
        '
        Me.lblRowHeightMGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowHeightMGrid.Location = New System.Drawing.Point(320, 117)
        Me.lblRowHeightMGrid.Name = "lblRowHeightMGrid"
        Me.lblRowHeightMGrid.Size = New System.Drawing.Size(58, 16)
        Me.lblRowHeightMGrid.TabIndex = 8
        Me.lblRowHeightMGrid.Text = "行高比:"
        '
        'lblRowHeightMHeader
        '
        Me.lblRowHeightMHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowHeightMHeader.Location = New System.Drawing.Point(320, 87)
        Me.lblRowHeightMHeader.Name = "lblRowHeightMHeader"
        Me.lblRowHeightMHeader.Size = New System.Drawing.Size(58, 16)
        Me.lblRowHeightMHeader.TabIndex = 7
        Me.lblRowHeightMHeader.Text = "行高比:"
        '
        'lblRowHeightMSubTitle
        '
        Me.lblRowHeightMSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowHeightMSubTitle.Location = New System.Drawing.Point(320, 57)
        Me.lblRowHeightMSubTitle.Name = "lblRowHeightMSubTitle"
        Me.lblRowHeightMSubTitle.Size = New System.Drawing.Size(58, 16)
        Me.lblRowHeightMSubTitle.TabIndex = 6
        Me.lblRowHeightMSubTitle.Text = "行高比:"
        '
        'lblFontFooter
        '
        Me.lblFontFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFontFooter.Location = New System.Drawing.Point(8, 147)
        Me.lblFontFooter.Name = "lblFontFooter"
        Me.lblFontFooter.Size = New System.Drawing.Size(72, 16)
        Me.lblFontFooter.TabIndex = 5
        Me.lblFontFooter.Text = "页脚字体:"
        '
        'lblFontGrid
        '
        Me.lblFontGrid.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFontGrid.Location = New System.Drawing.Point(8, 117)
        Me.lblFontGrid.Name = "lblFontGrid"
        Me.lblFontGrid.Size = New System.Drawing.Size(72, 16)
        Me.lblFontGrid.TabIndex = 4
        Me.lblFontGrid.Text = "表格字体:"
        '
        'lblFontHeader
        '
        Me.lblFontHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFontHeader.Location = New System.Drawing.Point(8, 87)
        Me.lblFontHeader.Name = "lblFontHeader"
        Me.lblFontHeader.Size = New System.Drawing.Size(72, 16)
        Me.lblFontHeader.TabIndex = 3
        Me.lblFontHeader.Text = "页头字体:"
        '
        'lblFontSubTitle
        '
        Me.lblFontSubTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFontSubTitle.Location = New System.Drawing.Point(8, 57)
        Me.lblFontSubTitle.Name = "lblFontSubTitle"
        Me.lblFontSubTitle.Size = New System.Drawing.Size(72, 16)
        Me.lblFontSubTitle.TabIndex = 2
        Me.lblFontSubTitle.Text = "副标字体:"
        '
        'lblRowHeightMTitle
        '
        Me.lblRowHeightMTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblRowHeightMTitle.Location = New System.Drawing.Point(320, 27)
        Me.lblRowHeightMTitle.Name = "lblRowHeightMTitle"
        Me.lblRowHeightMTitle.Size = New System.Drawing.Size(58, 16)
        Me.lblRowHeightMTitle.TabIndex = 1
        Me.lblRowHeightMTitle.Text = "行高比:"
        '
        'lblFontTitle
        '
        Me.lblFontTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFontTitle.Location = New System.Drawing.Point(8, 27)
        Me.lblFontTitle.Name = "lblFontTitle"
        Me.lblFontTitle.Size = New System.Drawing.Size(72, 16)
        Me.lblFontTitle.TabIndex = 0
        Me.lblFontTitle.Text = "标题字体:"
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOk.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdOk.Image = CType(resources.GetObject("cmdOk.Image"), System.Drawing.Image)
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOk.Location = New System.Drawing.Point(303, 488)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 30)
        Me.cmdOk.TabIndex = 50
        Me.cmdOk.Text = "确  定"
        Me.cmdOk.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'CmdCancel
        '
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CmdCancel.Image = CType(resources.GetObject("CmdCancel.Image"), System.Drawing.Image)
        Me.CmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdCancel.Location = New System.Drawing.Point(394, 488)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(80, 30)
        Me.CmdCancel.TabIndex = 51
        Me.CmdCancel.Text = "取  消"
        Me.CmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.NupFooterLineWidth)
        Me.GroupBox6.Controls.Add(Me.NupHeaderLineWidth)
        Me.GroupBox6.Controls.Add(Me.lblFooterLineWidth)
        Me.GroupBox6.Controls.Add(Me.lblHeaderLineWidth)
        Me.GroupBox6.Controls.Add(Me.NupGridBorderLineWidth)
        Me.GroupBox6.Controls.Add(Me.NupGridLineWidth)
        Me.GroupBox6.Controls.Add(Me.LblGridBorderLineWidth)
        Me.GroupBox6.Controls.Add(Me.LblGridLineWidth)
        Me.GroupBox6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox6.Location = New System.Drawing.Point(312, 184)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(254, 80)
        Me.GroupBox6.TabIndex = 43
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "线宽度"
        '
        'NupFooterLineWidth
        '
        Me.NupFooterLineWidth.DecimalPlaces = 1
        Me.NupFooterLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupFooterLineWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupFooterLineWidth.Location = New System.Drawing.Point(198, 53)
        Me.NupFooterLineWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupFooterLineWidth.Name = "NupFooterLineWidth"
        Me.NupFooterLineWidth.Size = New System.Drawing.Size(48, 23)
        Me.NupFooterLineWidth.TabIndex = 18
        Me.NupFooterLineWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NupFooterLineWidth.Value = New Decimal(New Integer() {15, 0, 0, 65536})
        '
        'NupHeaderLineWidth
        '
        Me.NupHeaderLineWidth.DecimalPlaces = 1
        Me.NupHeaderLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupHeaderLineWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupHeaderLineWidth.Location = New System.Drawing.Point(198, 22)
        Me.NupHeaderLineWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupHeaderLineWidth.Name = "NupHeaderLineWidth"
        Me.NupHeaderLineWidth.Size = New System.Drawing.Size(48, 23)
        Me.NupHeaderLineWidth.TabIndex = 17
        Me.NupHeaderLineWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NupHeaderLineWidth.Value = New Decimal(New Integer() {15, 0, 0, 65536})
        '
        'lblFooterLineWidth
        '
        Me.lblFooterLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFooterLineWidth.Location = New System.Drawing.Point(130, 56)
        Me.lblFooterLineWidth.Name = "lblFooterLineWidth"
        Me.lblFooterLineWidth.Size = New System.Drawing.Size(72, 16)
        Me.lblFooterLineWidth.TabIndex = 21
        Me.lblFooterLineWidth.Text = "页脚线宽:"
        '
        'lblHeaderLineWidth
        '
        Me.lblHeaderLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblHeaderLineWidth.Location = New System.Drawing.Point(130, 25)
        Me.lblHeaderLineWidth.Name = "lblHeaderLineWidth"
        Me.lblHeaderLineWidth.Size = New System.Drawing.Size(72, 16)
        Me.lblHeaderLineWidth.TabIndex = 20
        Me.lblHeaderLineWidth.Text = "页头线宽:"
        '
        'NupGridBorderLineWidth
        '
        Me.NupGridBorderLineWidth.DecimalPlaces = 1
        Me.NupGridBorderLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupGridBorderLineWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupGridBorderLineWidth.Location = New System.Drawing.Point(72, 22)
        Me.NupGridBorderLineWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupGridBorderLineWidth.Name = "NupGridBorderLineWidth"
        Me.NupGridBorderLineWidth.Size = New System.Drawing.Size(48, 23)
        Me.NupGridBorderLineWidth.TabIndex = 16
        Me.NupGridBorderLineWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NupGridBorderLineWidth.Value = New Decimal(New Integer() {15, 0, 0, 65536})
        '
        'NupGridLineWidth
        '
        Me.NupGridLineWidth.DecimalPlaces = 1
        Me.NupGridLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.NupGridLineWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NupGridLineWidth.Location = New System.Drawing.Point(72, 53)
        Me.NupGridLineWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NupGridLineWidth.Name = "NupGridLineWidth"
        Me.NupGridLineWidth.Size = New System.Drawing.Size(48, 23)
        Me.NupGridLineWidth.TabIndex = 15
        Me.NupGridLineWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NupGridLineWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LblGridBorderLineWidth
        '
        Me.LblGridBorderLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblGridBorderLineWidth.Location = New System.Drawing.Point(8, 25)
        Me.LblGridBorderLineWidth.Name = "LblGridBorderLineWidth"
        Me.LblGridBorderLineWidth.Size = New System.Drawing.Size(72, 16)
        Me.LblGridBorderLineWidth.TabIndex = 17
        Me.LblGridBorderLineWidth.Text = "边框线宽:"
        '
        'LblGridLineWidth
        '
        Me.LblGridLineWidth.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblGridLineWidth.Location = New System.Drawing.Point(8, 56)
        Me.LblGridLineWidth.Name = "LblGridLineWidth"
        Me.LblGridLineWidth.Size = New System.Drawing.Size(72, 16)
        Me.LblGridLineWidth.TabIndex = 15
        Me.LblGridLineWidth.Text = "表格线宽:"
        '
        'cmdApply
        '
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdApply.Image = CType(resources.GetObject("cmdApply.Image"), System.Drawing.Image)
        Me.cmdApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdApply.Location = New System.Drawing.Point(485, 488)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(80, 30)
        Me.cmdApply.TabIndex = 52
        Me.cmdApply.Text = "应  用"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'chbisPDNeedSave
        '
        Me.chbisPDNeedSave.AllowDrop = True
        Me.chbisPDNeedSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbisPDNeedSave.Location = New System.Drawing.Point(16, 488)
        Me.chbisPDNeedSave.Name = "chbisPDNeedSave"
        Me.chbisPDNeedSave.Size = New System.Drawing.Size(136, 24)
        Me.chbisPDNeedSave.TabIndex = 49
        Me.chbisPDNeedSave.Text = "需要保存报表设置"
        '
        'FrmReportPage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 16)
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(576, 525)
        Me.Controls.Add(Me.chbisPDNeedSave)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmReportPage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "打印页面设置"
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.NupPaperRowsSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperColsSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperRows, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperCols, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.NupPaperMarginsBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperMarginsRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperMarginsTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperMarginsLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.NupPaperHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupPaperWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.NupRowHeightMTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowSpaceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowSpaceHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowSpaceSubTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowSpaceTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowHeightMFooter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowHeightMGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowHeightMHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupRowHeightMSubTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        CType(Me.NupFooterLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupHeaderLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupGridBorderLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupGridLineWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents btnFooter As System.Windows.Forms.Button
    Friend WithEvents btnGrid As System.Windows.Forms.Button
    Friend WithEvents btnHeader As System.Windows.Forms.Button
    Friend WithEvents btnSubTitle As System.Windows.Forms.Button
    Friend WithEvents btnTitle As System.Windows.Forms.Button
    Friend WithEvents chbisPDNeedSave As System.Windows.Forms.CheckBox
    Friend WithEvents ChbPageNumber As System.Windows.Forms.CheckBox
    Friend WithEvents chbPaperFooterIsNearGrid As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cobPaperKind As System.Windows.Forms.ComboBox
    Friend WithEvents cobPaperName As System.Windows.Forms.ComboBox
    Friend WithEvents cobPrinterName As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblFontFooter As System.Windows.Forms.Label
    Friend WithEvents lblFontGrid As System.Windows.Forms.Label
    Friend WithEvents lblFontHeader As System.Windows.Forms.Label
    Friend WithEvents lblFontSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblFontTitle As System.Windows.Forms.Label
    Friend WithEvents lblFooterLineWidth As System.Windows.Forms.Label
    Friend WithEvents LblGridBorderLineWidth As System.Windows.Forms.Label
    Friend WithEvents lblHeaderLineWidth As System.Windows.Forms.Label
    Friend WithEvents lblPageName As System.Windows.Forms.Label
    Friend WithEvents lblPaperCols As System.Windows.Forms.Label
    Friend WithEvents lblPaperColsSpace As System.Windows.Forms.Label
    Friend WithEvents lblPaperHeight As System.Windows.Forms.Label
    Friend WithEvents lblPaperKind As System.Windows.Forms.Label
    Friend WithEvents lblPaperMarginsBottom As System.Windows.Forms.Label
    Friend WithEvents lblPaperMarginsLeft As System.Windows.Forms.Label
    Friend WithEvents lblPaperMarginsRight As System.Windows.Forms.Label
    Friend WithEvents lblPaperMarginsTop As System.Windows.Forms.Label
    Friend WithEvents lblPaperName As System.Windows.Forms.Label
    Friend WithEvents lblPaperRows As System.Windows.Forms.Label
    Friend WithEvents lblPaperRowsSpace As System.Windows.Forms.Label
    Friend WithEvents lblPaperWidth As System.Windows.Forms.Label
    Friend WithEvents lblPrinterName As System.Windows.Forms.Label
    Friend WithEvents lblPrintName As System.Windows.Forms.Label
    Friend WithEvents lblRowHeightMFooter As System.Windows.Forms.Label
    Friend WithEvents lblRowHeightMGrid As System.Windows.Forms.Label
    Friend WithEvents lblRowHeightMHeader As System.Windows.Forms.Label
    Friend WithEvents lblRowHeightMSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblRowHeightMTitle As System.Windows.Forms.Label
    Friend WithEvents lblRowSpaceGrid As System.Windows.Forms.Label
    Friend WithEvents lblRowSpaceHeader As System.Windows.Forms.Label
    Friend WithEvents lblRowSpaceSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblRowSpaceTitle As System.Windows.Forms.Label
    Friend WithEvents NupFooterLineWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupGridBorderLineWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupGridLineWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupHeaderLineWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperCols As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperColsSpace As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperMarginsBottom As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperMarginsLeft As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperMarginsRight As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperMarginsTop As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperRows As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperRowsSpace As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupPaperWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowHeightMFooter As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowHeightMGrid As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowHeightMHeader As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowHeightMSubTitle As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowHeightMTitle As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowSpaceGrid As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowSpaceHeader As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowSpaceSubTitle As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupRowSpaceTitle As System.Windows.Forms.NumericUpDown
    Friend WithEvents PicPaperLandscape As System.Windows.Forms.PictureBox
    Friend WithEvents RadPaperLandscape1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadPaperLandscape2 As System.Windows.Forms.RadioButton
    Friend WithEvents txtFontFooter As System.Windows.Forms.TextBox
    Friend WithEvents txtFontGrid As System.Windows.Forms.TextBox
    Friend WithEvents txtFontHeader As System.Windows.Forms.TextBox
    Friend WithEvents txtFontSubTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtFontTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtPageName As System.Windows.Forms.TextBox
    Friend WithEvents LblGridLineWidth As System.Windows.Forms.Label
End Class
