Imports KHDataLibrary.KHDataLibrary
Imports LordeVia.LordeVia

Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmReportField))
        Me.panCmd = New System.Windows.Forms.Panel
        Me.chbisPDNeedSave = New System.Windows.Forms.CheckBox
        Me.CmdAppply = New System.Windows.Forms.Button
        Me.cmdNewField = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.CmdOk = New System.Windows.Forms.Button
        Me.cmdUp = New System.Windows.Forms.Button
        Me.cmdDown = New System.Windows.Forms.Button
        Me.cmdCheck = New System.Windows.Forms.Button
        Me.CmdDel = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.splRight = New System.Windows.Forms.Splitter
        Me.TabSelect = New System.Windows.Forms.TabControl
        Me.TabPSelectHeader = New System.Windows.Forms.TabPage
        Me.grdHeader = New LordeVia.DataGridEx.DataGridEx
        Me.TabPSelectField = New System.Windows.Forms.TabPage
        Me.grdField = New LordeVia.DataGridEx.DataGridEx
        Me.TabPSelectStatistic = New System.Windows.Forms.TabPage
        Me.grbBottom = New System.Windows.Forms.GroupBox
        Me.chcGridChineseField = New KHCSharpLibrary.Combos.CheckCombo
        Me.Label7 = New System.Windows.Forms.Label
        Me.chcGridRowToColFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.chcGridSumFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.chcGridStatisticsFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.chcGridPaginationFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.chcGridSortFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.chcGridTotalFields = New KHCSharpLibrary.Combos.CheckCombo
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.grbTop = New System.Windows.Forms.GroupBox
        Me.chkGridIsSumTotal = New System.Windows.Forms.CheckBox
        Me.nupGridMaxColCharNumber = New System.Windows.Forms.NumericUpDown
        Me.txtGridAdjuctFields = New System.Windows.Forms.TextBox
        Me.lblGridAdjuctFields = New System.Windows.Forms.Label
        Me.chkGridIsRowAutoNumber = New System.Windows.Forms.CheckBox
        Me.chkGridIsPageTotal = New System.Windows.Forms.CheckBox
        Me.chkPaperIsZoomIn = New System.Windows.Forms.CheckBox
        Me.chkGridIsFillBlank = New System.Windows.Forms.CheckBox
        Me.chkGridIsDeleteRowNull = New System.Windows.Forms.CheckBox
        Me.chkGridIsDeleteColNull = New System.Windows.Forms.CheckBox
        Me.lblGridMaxColCharNumber = New System.Windows.Forms.Label
        Me.TabPSelectName = New System.Windows.Forms.TabPage
        Me.lblName = New System.Windows.Forms.Label
        Me.txtFooter = New System.Windows.Forms.TextBox
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblCode = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblFooter = New System.Windows.Forms.Label
        Me.txtCode = New System.Windows.Forms.TextBox
        Me.txtHeader = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtSubTitle = New System.Windows.Forms.TextBox
        Me.lblSubtitle = New System.Windows.Forms.Label
        Me.TabPSelectRowToCol = New System.Windows.Forms.TabPage
        Me.grdRowToCol = New LordeVia.DataGridEx.DataGridEx
        Me.panCmd.SuspendLayout()
        Me.TabSelect.SuspendLayout()
        Me.TabPSelectHeader.SuspendLayout()
        CType(Me.grdHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPSelectField.SuspendLayout()
        CType(Me.grdField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPSelectStatistic.SuspendLayout()
        Me.grbBottom.SuspendLayout()
        Me.grbTop.SuspendLayout()
        CType(Me.nupGridMaxColCharNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPSelectName.SuspendLayout()
        Me.TabPSelectRowToCol.SuspendLayout()
        CType(Me.grdRowToCol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panCmd
        '
        Me.panCmd.Controls.Add(Me.chbisPDNeedSave)
        Me.panCmd.Controls.Add(Me.CmdAppply)
        Me.panCmd.Controls.Add(Me.cmdNewField)
        Me.panCmd.Controls.Add(Me.CmdCancel)
        Me.panCmd.Controls.Add(Me.CmdOk)
        Me.panCmd.Controls.Add(Me.cmdUp)
        Me.panCmd.Controls.Add(Me.cmdDown)
        Me.panCmd.Controls.Add(Me.cmdCheck)
        Me.panCmd.Controls.Add(Me.CmdDel)
        Me.panCmd.Controls.Add(Me.cmdAdd)
        Me.panCmd.Dock = System.Windows.Forms.DockStyle.Right
        Me.panCmd.Location = New System.Drawing.Point(690, 0)
        Me.panCmd.Name = "panCmd"
        Me.panCmd.Size = New System.Drawing.Size(96, 518)
        Me.panCmd.TabIndex = 0
        '
        'chbisPDNeedSave
        '
        Me.chbisPDNeedSave.AllowDrop = True
        Me.chbisPDNeedSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbisPDNeedSave.Location = New System.Drawing.Point(8, 367)
        Me.chbisPDNeedSave.Name = "chbisPDNeedSave"
        Me.chbisPDNeedSave.Size = New System.Drawing.Size(80, 48)
        Me.chbisPDNeedSave.TabIndex = 20
        Me.chbisPDNeedSave.Text = "需要保存报表设置"
        '
        'CmdAppply
        '
        Me.CmdAppply.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdAppply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAppply.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CmdAppply.Image = CType(resources.GetObject("CmdAppply.Image"), System.Drawing.Image)
        Me.CmdAppply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAppply.Location = New System.Drawing.Point(8, 314)
        Me.CmdAppply.Name = "CmdAppply"
        Me.CmdAppply.Size = New System.Drawing.Size(80, 30)
        Me.CmdAppply.TabIndex = 19
        Me.CmdAppply.Text = "应  用"
        Me.CmdAppply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdNewField
        '
        Me.cmdNewField.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewField.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNewField.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdNewField.Image = CType(resources.GetObject("cmdNewField.Image"), System.Drawing.Image)
        Me.cmdNewField.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdNewField.Location = New System.Drawing.Point(8, 166)
        Me.cmdNewField.Name = "cmdNewField"
        Me.cmdNewField.Size = New System.Drawing.Size(80, 30)
        Me.cmdNewField.TabIndex = 13
        Me.cmdNewField.Text = "收集新行"
        Me.cmdNewField.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CmdCancel.Image = CType(resources.GetObject("CmdCancel.Image"), System.Drawing.Image)
        Me.CmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdCancel.Location = New System.Drawing.Point(8, 277)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(80, 30)
        Me.CmdCancel.TabIndex = 18
        Me.CmdCancel.Text = "取  消"
        Me.CmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdOk.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CmdOk.Image = CType(resources.GetObject("CmdOk.Image"), System.Drawing.Image)
        Me.CmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdOk.Location = New System.Drawing.Point(8, 240)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(80, 30)
        Me.CmdOk.TabIndex = 17
        Me.CmdOk.Text = "确  定"
        Me.CmdOk.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdUp
        '
        Me.cmdUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdUp.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUp.Image = CType(resources.GetObject("cmdUp.Image"), System.Drawing.Image)
        Me.cmdUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdUp.Location = New System.Drawing.Point(8, 22)
        Me.cmdUp.Name = "cmdUp"
        Me.cmdUp.Size = New System.Drawing.Size(80, 28)
        Me.cmdUp.TabIndex = 11
        Me.cmdUp.Text = "上  移"
        Me.cmdUp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdDown
        '
        Me.cmdDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDown.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDown.Image = CType(resources.GetObject("cmdDown.Image"), System.Drawing.Image)
        Me.cmdDown.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDown.Location = New System.Drawing.Point(8, 57)
        Me.cmdDown.Name = "cmdDown"
        Me.cmdDown.Size = New System.Drawing.Size(80, 28)
        Me.cmdDown.TabIndex = 12
        Me.cmdDown.Text = "下  移"
        Me.cmdDown.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdCheck
        '
        Me.cmdCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCheck.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdCheck.Image = CType(resources.GetObject("cmdCheck.Image"), System.Drawing.Image)
        Me.cmdCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCheck.Location = New System.Drawing.Point(8, 203)
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(80, 30)
        Me.cmdCheck.TabIndex = 16
        Me.cmdCheck.Text = "检查重名"
        Me.cmdCheck.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdDel
        '
        Me.CmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdDel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdDel.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CmdDel.Image = CType(resources.GetObject("CmdDel.Image"), System.Drawing.Image)
        Me.CmdDel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdDel.Location = New System.Drawing.Point(8, 92)
        Me.CmdDel.Name = "CmdDel"
        Me.CmdDel.Size = New System.Drawing.Size(80, 30)
        Me.CmdDel.TabIndex = 15
        Me.CmdDel.Text = "删旧项"
        Me.CmdDel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdd.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAdd.Location = New System.Drawing.Point(8, 129)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(80, 30)
        Me.cmdAdd.TabIndex = 14
        Me.cmdAdd.Text = "加新项"
        Me.cmdAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'splRight
        '
        Me.splRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.splRight.Enabled = False
        Me.splRight.Location = New System.Drawing.Point(687, 0)
        Me.splRight.Name = "splRight"
        Me.splRight.Size = New System.Drawing.Size(3, 518)
        Me.splRight.TabIndex = 1
        Me.splRight.TabStop = False
        '
        'TabSelect
        '
        Me.TabSelect.Controls.Add(Me.TabPSelectHeader)
        Me.TabSelect.Controls.Add(Me.TabPSelectField)
        Me.TabSelect.Controls.Add(Me.TabPSelectStatistic)
        Me.TabSelect.Controls.Add(Me.TabPSelectName)
        Me.TabSelect.Controls.Add(Me.TabPSelectRowToCol)
        Me.TabSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabSelect.Location = New System.Drawing.Point(0, 0)
        Me.TabSelect.Name = "TabSelect"
        Me.TabSelect.SelectedIndex = 0
        Me.TabSelect.Size = New System.Drawing.Size(687, 518)
        Me.TabSelect.TabIndex = 0
        '
        'TabPSelectHeader
        '
        Me.TabPSelectHeader.Controls.Add(Me.grdHeader)
        Me.TabPSelectHeader.Location = New System.Drawing.Point(4, 23)
        Me.TabPSelectHeader.Name = "TabPSelectHeader"
        Me.TabPSelectHeader.Size = New System.Drawing.Size(679, 491)
        Me.TabPSelectHeader.TabIndex = 0
        Me.TabPSelectHeader.Text = "页头页脚"
        '
        'grdHeader
        '
        Me.grdHeader.CaptionVisible = False
        Me.grdHeader.CustomColumnHeaderFont = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdHeader.CustomColumnHeaders = False
        Me.grdHeader.DataMember = ""
        Me.grdHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdHeader.EnterKeyMode = LordeVia.DataGridEx.EnterMode.MoveEnter
        Me.grdHeader.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdHeader.HeaderFont = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdHeader.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdHeader.Location = New System.Drawing.Point(0, 0)
        Me.grdHeader.MouseOverNotificationEnabled = False
        Me.grdHeader.Name = "grdHeader"
        Me.grdHeader.PageSettings = Nothing
        Me.grdHeader.RedFontFieldNames = Nothing
        Me.grdHeader.RedFontRowCondition = Nothing
        Me.grdHeader.RowsInCaption = 1
        Me.grdHeader.SelectionBackColor = System.Drawing.Color.LightBlue
        Me.grdHeader.SelectionMode = LordeVia.DataGridEx.GridSelection.CellSelect
        Me.grdHeader.ShowRowNumber = True
        Me.grdHeader.Size = New System.Drawing.Size(679, 491)
        Me.grdHeader.TabIndex = 11
        '
        'TabPSelectField
        '
        Me.TabPSelectField.Controls.Add(Me.grdField)
        Me.TabPSelectField.Location = New System.Drawing.Point(4, 23)
        Me.TabPSelectField.Name = "TabPSelectField"
        Me.TabPSelectField.Size = New System.Drawing.Size(679, 491)
        Me.TabPSelectField.TabIndex = 1
        Me.TabPSelectField.Text = "明细项目"
        '
        'grdField
        '
        Me.grdField.CaptionVisible = False
        Me.grdField.CustomColumnHeaderFont = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdField.CustomColumnHeaders = False
        Me.grdField.DataMember = ""
        Me.grdField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdField.EnterKeyMode = LordeVia.DataGridEx.EnterMode.MoveEnter
        Me.grdField.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdField.HeaderFont = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdField.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdField.Location = New System.Drawing.Point(0, 0)
        Me.grdField.MouseOverNotificationEnabled = False
        Me.grdField.Name = "grdField"
        Me.grdField.PageSettings = Nothing
        Me.grdField.RedFontFieldNames = Nothing
        Me.grdField.RedFontRowCondition = Nothing
        Me.grdField.RowsInCaption = 1
        Me.grdField.SelectionBackColor = System.Drawing.Color.LightBlue
        Me.grdField.SelectionMode = LordeVia.DataGridEx.GridSelection.CellSelect
        Me.grdField.ShowRowNumber = True
        Me.grdField.Size = New System.Drawing.Size(679, 491)
        Me.grdField.TabIndex = 10
        '
        'TabPSelectStatistic
        '
        Me.TabPSelectStatistic.Controls.Add(Me.grbBottom)
        Me.TabPSelectStatistic.Controls.Add(Me.grbTop)
        Me.TabPSelectStatistic.Location = New System.Drawing.Point(4, 23)
        Me.TabPSelectStatistic.Name = "TabPSelectStatistic"
        Me.TabPSelectStatistic.Size = New System.Drawing.Size(679, 491)
        Me.TabPSelectStatistic.TabIndex = 2
        Me.TabPSelectStatistic.Text = "统计属性"
        '
        'grbBottom
        '
        Me.grbBottom.Controls.Add(Me.chcGridChineseField)
        Me.grbBottom.Controls.Add(Me.Label7)
        Me.grbBottom.Controls.Add(Me.chcGridRowToColFields)
        Me.grbBottom.Controls.Add(Me.chcGridSumFields)
        Me.grbBottom.Controls.Add(Me.chcGridStatisticsFields)
        Me.grbBottom.Controls.Add(Me.chcGridPaginationFields)
        Me.grbBottom.Controls.Add(Me.chcGridSortFields)
        Me.grbBottom.Controls.Add(Me.chcGridTotalFields)
        Me.grbBottom.Controls.Add(Me.Label6)
        Me.grbBottom.Controls.Add(Me.Label5)
        Me.grbBottom.Controls.Add(Me.Label4)
        Me.grbBottom.Controls.Add(Me.Label3)
        Me.grbBottom.Controls.Add(Me.Label2)
        Me.grbBottom.Controls.Add(Me.Label1)
        Me.grbBottom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grbBottom.Location = New System.Drawing.Point(0, 168)
        Me.grbBottom.Name = "grbBottom"
        Me.grbBottom.Size = New System.Drawing.Size(665, 316)
        Me.grbBottom.TabIndex = 12
        Me.grbBottom.TabStop = False
        '
        'chcGridChineseField
        '
        Me.chcGridChineseField.IsHightlited = True
        Me.chcGridChineseField.Location = New System.Drawing.Point(104, 72)
        Me.chcGridChineseField.Name = "chcGridChineseField"
        Me.chcGridChineseField.ReadOnly = True
        Me.chcGridChineseField.Size = New System.Drawing.Size(552, 23)
        Me.chcGridChineseField.TabIndex = 31
        Me.chcGridChineseField.TreeImageList = Nothing
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 75)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(105, 16)
        Me.Label7.TabIndex = 35
        Me.Label7.Text = "金额大写项目:"
        '
        'chcGridRowToColFields
        '
        Me.chcGridRowToColFields.IsHightlited = True
        Me.chcGridRowToColFields.Location = New System.Drawing.Point(104, 272)
        Me.chcGridRowToColFields.Name = "chcGridRowToColFields"
        Me.chcGridRowToColFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridRowToColFields.TabIndex = 36
        Me.chcGridRowToColFields.TreeImageList = Nothing
        '
        'chcGridSumFields
        '
        Me.chcGridSumFields.IsHightlited = True
        Me.chcGridSumFields.Location = New System.Drawing.Point(104, 232)
        Me.chcGridSumFields.Name = "chcGridSumFields"
        Me.chcGridSumFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridSumFields.TabIndex = 35
        Me.chcGridSumFields.TreeImageList = Nothing
        '
        'chcGridStatisticsFields
        '
        Me.chcGridStatisticsFields.IsHightlited = True
        Me.chcGridStatisticsFields.Location = New System.Drawing.Point(104, 192)
        Me.chcGridStatisticsFields.Name = "chcGridStatisticsFields"
        Me.chcGridStatisticsFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridStatisticsFields.TabIndex = 34
        Me.chcGridStatisticsFields.TreeImageList = Nothing
        '
        'chcGridPaginationFields
        '
        Me.chcGridPaginationFields.IsHightlited = True
        Me.chcGridPaginationFields.Location = New System.Drawing.Point(104, 152)
        Me.chcGridPaginationFields.Name = "chcGridPaginationFields"
        Me.chcGridPaginationFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridPaginationFields.TabIndex = 33
        Me.chcGridPaginationFields.TreeImageList = Nothing
        '
        'chcGridSortFields
        '
        Me.chcGridSortFields.IsHightlited = True
        Me.chcGridSortFields.Location = New System.Drawing.Point(104, 112)
        Me.chcGridSortFields.Name = "chcGridSortFields"
        Me.chcGridSortFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridSortFields.TabIndex = 32
        Me.chcGridSortFields.TreeImageList = Nothing
        '
        'chcGridTotalFields
        '
        Me.chcGridTotalFields.IsHightlited = True
        Me.chcGridTotalFields.Location = New System.Drawing.Point(104, 32)
        Me.chcGridTotalFields.Name = "chcGridTotalFields"
        Me.chcGridTotalFields.ReadOnly = True
        Me.chcGridTotalFields.Size = New System.Drawing.Size(552, 23)
        Me.chcGridTotalFields.TabIndex = 30
        Me.chcGridTotalFields.TreeImageList = Nothing
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 275)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 16)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "将行转列项目:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 235)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "分组小计项目:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 195)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(105, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "汇总明细项目:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 155)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "副标题分页项:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = ""
        Me.Label2.Text = "报表排序项目:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "统计数值项目:"
        '
        'grbTop
        '
        Me.grbTop.Controls.Add(Me.chkGridIsSumTotal)
        Me.grbTop.Controls.Add(Me.nupGridMaxColCharNumber)
        Me.grbTop.Controls.Add(Me.txtGridAdjuctFields)
        Me.grbTop.Controls.Add(Me.lblGridAdjuctFields)
        Me.grbTop.Controls.Add(Me.chkGridIsRowAutoNumber)
        Me.grbTop.Controls.Add(Me.chkGridIsPageTotal)
        Me.grbTop.Controls.Add(Me.chkPaperIsZoomIn)
        Me.grbTop.Controls.Add(Me.chkGridIsFillBlank)
        Me.grbTop.Controls.Add(Me.chkGridIsDeleteRowNull)
        Me.grbTop.Controls.Add(Me.chkGridIsDeleteColNull)
        Me.grbTop.Controls.Add(Me.lblGridMaxColCharNumber)
        Me.grbTop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grbTop.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grbTop.Location = New System.Drawing.Point(0, 0)
        Me.grbTop.Name = "grbTop"
        Me.grbTop.Size = New System.Drawing.Size(665, 160)
        Me.grbTop.TabIndex = 11
        Me.grbTop.TabStop = False
        '
        'chkGridIsSumTotal
        '
        Me.chkGridIsSumTotal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsSumTotal.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsSumTotal.Location = New System.Drawing.Point(328, 48)
        Me.chkGridIsSumTotal.Name = "chkGridIsSumTotal"
        Me.chkGridIsSumTotal.Size = New System.Drawing.Size(150, 25)
        Me.chkGridIsSumTotal.TabIndex = 26
        Me.chkGridIsSumTotal.Text = "是否需要全部总计"
        '
        'nupGridMaxColCharNumber
        '
        Me.nupGridMaxColCharNumber.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.nupGridMaxColCharNumber.Location = New System.Drawing.Point(595, 19)
        Me.nupGridMaxColCharNumber.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupGridMaxColCharNumber.Name = "nupGridMaxColCharNumber"
        Me.nupGridMaxColCharNumber.Size = New System.Drawing.Size(62, 23)
        Me.nupGridMaxColCharNumber.TabIndex = 27
        Me.nupGridMaxColCharNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nupGridMaxColCharNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtGridAdjuctFields
        '
        Me.txtGridAdjuctFields.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGridAdjuctFields.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtGridAdjuctFields.Location = New System.Drawing.Point(104, 88)
        Me.txtGridAdjuctFields.Multiline = True
        Me.txtGridAdjuctFields.Name = "txtGridAdjuctFields"
        Me.txtGridAdjuctFields.Size = New System.Drawing.Size(552, 53)
        Me.txtGridAdjuctFields.TabIndex = 29
        Me.txtGridAdjuctFields.Text = ""
        '
        'lblGridAdjuctFields
        '
        Me.lblGridAdjuctFields.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblGridAdjuctFields.Location = New System.Drawing.Point(8, 89)
        Me.lblGridAdjuctFields.Name = "lblGridAdjuctFields"
        Me.lblGridAdjuctFields.Size = New System.Drawing.Size(104, 16)
        Me.lblGridAdjuctFields.TabIndex = 27
        Me.lblGridAdjuctFields.Text = "附加空白项目:"
        '
        'chkGridIsRowAutoNumber
        '
        Me.chkGridIsRowAutoNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsRowAutoNumber.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsRowAutoNumber.Location = New System.Drawing.Point(488, 48)
        Me.chkGridIsRowAutoNumber.Name = "chkGridIsRowAutoNumber"
        Me.chkGridIsRowAutoNumber.Size = New System.Drawing.Size(168, 25)
        Me.chkGridIsRowAutoNumber.TabIndex = 28
        Me.chkGridIsRowAutoNumber.Text = "是否附加自动编号列"
        '
        'chkGridIsPageTotal
        '
        Me.chkGridIsPageTotal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsPageTotal.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsPageTotal.Location = New System.Drawing.Point(328, 16)
        Me.chkGridIsPageTotal.Name = "chkGridIsPageTotal"
        Me.chkGridIsPageTotal.Size = New System.Drawing.Size(150, 25)
        Me.chkGridIsPageTotal.TabIndex = 25
        Me.chkGridIsPageTotal.Text = "是否需要每页小计"
        '
        'chkPaperIsZoomIn
        '
        Me.chkPaperIsZoomIn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPaperIsZoomIn.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkPaperIsZoomIn.Location = New System.Drawing.Point(168, 48)
        Me.chkPaperIsZoomIn.Name = "chkPaperIsZoomIn"
        Me.chkPaperIsZoomIn.Size = New System.Drawing.Size(150, 25)
        Me.chkPaperIsZoomIn.TabIndex = 24
        Me.chkPaperIsZoomIn.Text = "是否充满第一个分页"
        '
        'chkGridIsFillBlank
        '
        Me.chkGridIsFillBlank.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsFillBlank.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsFillBlank.Location = New System.Drawing.Point(168, 16)
        Me.chkGridIsFillBlank.Name = "chkGridIsFillBlank"
        Me.chkGridIsFillBlank.Size = New System.Drawing.Size(150, 25)
        Me.chkGridIsFillBlank.TabIndex = 23
        Me.chkGridIsFillBlank.Text = "是否在表尾填充空行"
        '
        'chkGridIsDeleteRowNull
        '
        Me.chkGridIsDeleteRowNull.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsDeleteRowNull.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsDeleteRowNull.Location = New System.Drawing.Point(8, 48)
        Me.chkGridIsDeleteRowNull.Name = "chkGridIsDeleteRowNull"
        Me.chkGridIsDeleteRowNull.Size = New System.Drawing.Size(150, 25)
        Me.chkGridIsDeleteRowNull.TabIndex = 22
        Me.chkGridIsDeleteRowNull.Text = "是否排除报表空行"
        '
        'chkGridIsDeleteColNull
        '
        Me.chkGridIsDeleteColNull.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGridIsDeleteColNull.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkGridIsDeleteColNull.Location = New System.Drawing.Point(8, 16)
        Me.chkGridIsDeleteColNull.Name = "chkGridIsDeleteColNull"
        Me.chkGridIsDeleteColNull.Size = New System.Drawing.Size(150, 25)
        Me.chkGridIsDeleteColNull.TabIndex = 21
        Me.chkGridIsDeleteColNull.Text = "是否排除报表空列"
        '
        'lblGridMaxColCharNumber
        '
        Me.lblGridMaxColCharNumber.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblGridMaxColCharNumber.Location = New System.Drawing.Point(486, 22)
        Me.lblGridMaxColCharNumber.Name = "lblGridMaxColCharNumber"
        Me.lblGridMaxColCharNumber.Size = New System.Drawing.Size(122, 25)
        Me.lblGridMaxColCharNumber.TabIndex = 20
        Me.lblGridMaxColCharNumber.Text = "最大列宽字符数:"
        '
        'TabPSelectName
        '
        Me.TabPSelectName.Controls.Add(Me.lblName)
        Me.TabPSelectName.Controls.Add(Me.txtFooter)
        Me.TabPSelectName.Controls.Add(Me.txtTitle)
        Me.TabPSelectName.Controls.Add(Me.lblTitle)
        Me.TabPSelectName.Controls.Add(Me.lblCode)
        Me.TabPSelectName.Controls.Add(Me.lblHeader)
        Me.TabPSelectName.Controls.Add(Me.lblFooter)
        Me.TabPSelectName.Controls.Add(Me.txtCode)
        Me.TabPSelectName.Controls.Add(Me.txtHeader)
        Me.TabPSelectName.Controls.Add(Me.txtName)
        Me.TabPSelectName.Controls.Add(Me.txtSubTitle)
        Me.TabPSelectName.Controls.Add(Me.lblSubtitle)
        Me.TabPSelectName.Location = New System.Drawing.Point(4, 23)
        Me.TabPSelectName.Name = "TabPSelectName"
        Me.TabPSelectName.Size = New System.Drawing.Size(679, 491)
        Me.TabPSelectName.TabIndex = 3
        Me.TabPSelectName.Text = "名称属性"
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblName.Location = New System.Drawing.Point(336, 19)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(72, 16)
        Me.lblName.TabIndex = 17
        Me.lblName.Text = "报表名称:"
        '
        'txtFooter
        '
        Me.txtFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFooter.Location = New System.Drawing.Point(80, 312)
        Me.txtFooter.Multiline = True
        Me.txtFooter.Name = "txtFooter"
        Me.txtFooter.Size = New System.Drawing.Size(592, 168)
        Me.txtFooter.TabIndex = 15
        Me.txtFooter.Text = ""
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(80, 48)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(592, 23)
        Me.txtTitle.TabIndex = 10
        Me.txtTitle.Text = ""
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(8, 51)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(72, 16)
        Me.lblTitle.TabIndex = 9
        Me.lblTitle.Text = "报表标题:"
        '
        'lblCode
        '
        Me.lblCode.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblCode.Location = New System.Drawing.Point(8, 19)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(72, 16)
        Me.lblCode.TabIndex = 6
        Me.lblCode.Text = "报表代号:"
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(8, 128)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(72, 16)
        Me.lblHeader.TabIndex = 14
        Me.lblHeader.Text = "报表页头:"
        '
        'lblFooter
        '
        Me.lblFooter.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFooter.Location = New System.Drawing.Point(8, 312)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(72, 16)
        Me.lblFooter.TabIndex = 16
        Me.lblFooter.Text = "报表页脚:"
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(80, 16)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(248, 23)
        Me.txtCode.TabIndex = 7
        Me.txtCode.Text = ""
        '
        'txtHeader
        '
        Me.txtHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHeader.Location = New System.Drawing.Point(80, 128)
        Me.txtHeader.Multiline = True
        Me.txtHeader.Name = "txtHeader"
        Me.txtHeader.Size = New System.Drawing.Size(592, 168)
        Me.txtHeader.TabIndex = 13
        Me.txtHeader.Text = ""
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(408, 16)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(264, 23)
        Me.txtName.TabIndex = 8
        Me.txtName.Text = ""
        '
        'txtSubTitle
        '
        Me.txtSubTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubTitle.Location = New System.Drawing.Point(80, 86)
        Me.txtSubTitle.Name = "txtSubTitle"
        Me.txtSubTitle.Size = New System.Drawing.Size(592, 23)
        Me.txtSubTitle.TabIndex = 12
        Me.txtSubTitle.Text = ""
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblSubtitle.Location = New System.Drawing.Point(8, 86)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(72, 16)
        Me.lblSubtitle.TabIndex = 11
        Me.lblSubtitle.Text = "报表副标:"
        '
        'TabPSelectRowToCol
        '
        Me.TabPSelectRowToCol.Controls.Add(Me.grdRowToCol)
        Me.TabPSelectRowToCol.Location = New System.Drawing.Point(4, 23)
        Me.TabPSelectRowToCol.Name = "TabPSelectRowToCol"
        Me.TabPSelectRowToCol.Size = New System.Drawing.Size(679, 491)
        Me.TabPSelectRowToCol.TabIndex = 4
        Me.TabPSelectRowToCol.Text = "行转列标题顺序"
        '
        'grdRowToCol
        '
        Me.grdRowToCol.CustomColumnHeaderFont = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdRowToCol.CustomColumnHeaders = False
        Me.grdRowToCol.DataMember = ""
        Me.grdRowToCol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdRowToCol.EnterKeyMode = LordeVia.DataGridEx.EnterMode.MoveEnter
        Me.grdRowToCol.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdRowToCol.HeaderFont = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.grdRowToCol.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdRowToCol.Location = New System.Drawing.Point(0, 0)
        Me.grdRowToCol.MouseOverNotificationEnabled = False
        Me.grdRowToCol.Name = "grdRowToCol"
        Me.grdRowToCol.PageSettings = Nothing
        Me.grdRowToCol.RedFontFieldNames = Nothing
        Me.grdRowToCol.RedFontRowCondition = Nothing
        Me.grdRowToCol.RowsInCaption = 1
        Me.grdRowToCol.SelectionBackColor = System.Drawing.Color.LightBlue
        Me.grdRowToCol.SelectionMode = LordeVia.DataGridEx.GridSelection.CellSelect
        Me.grdRowToCol.ShowRowNumber = True
        Me.grdRowToCol.Size = New System.Drawing.Size(679, 491)
        Me.grdRowToCol.TabIndex = 11
        '
        'FrmReportField
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 16)
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(786, 518)
        Me.Controls.Add(Me.TabSelect)
        Me.Controls.Add(Me.splRight)
        Me.Controls.Add(Me.panCmd)
        Me.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmReportField"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "设置报表打印项目"
        Me.panCmd.ResumeLayout(False)
        Me.TabSelect.ResumeLayout(False)
        Me.TabPSelectHeader.ResumeLayout(False)
        CType(Me.grdHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPSelectField.ResumeLayout(False)
        CType(Me.grdField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPSelectStatistic.ResumeLayout(False)
        Me.grbBottom.ResumeLayout(False)
        Me.grbTop.ResumeLayout(False)
        CType(Me.nupGridMaxColCharNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPSelectName.ResumeLayout(False)
        Me.TabPSelectRowToCol.ResumeLayout(False)
        CType(Me.grdRowToCol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
