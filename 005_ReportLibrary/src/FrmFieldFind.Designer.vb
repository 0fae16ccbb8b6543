Partial Class FrmFieldFind
    Inherits System.Windows.Forms.Form

    '窗体重写 dispose 以清理组件列表。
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
    Friend WithEvents cboCondition As System.Windows.Forms.ComboBox
    Friend WithEvents cboField As System.Windows.Forms.ComboBox
    Friend WithEvents cboRelation As System.Windows.Forms.ComboBox
    Friend WithEvents cboResource As System.Windows.Forms.ComboBox
    Friend WithEvents chcFieldValue As KHCSharpLibrary.Combos.CheckCombo
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader0 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GrpInput As System.Windows.Forms.GroupBox
    Friend WithEvents lblCondition As System.Windows.Forms.Label
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents LblFieldValue As System.Windows.Forms.Label
    Friend WithEvents LblRelation As System.Windows.Forms.Label
    Friend WithEvents LblResource As System.Windows.Forms.Label
    Friend WithEvents LvwConditionList As System.Windows.Forms.ListView

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmFieldFind))
        Me.lblField = New System.Windows.Forms.Label
        Me.cboField = New System.Windows.Forms.ComboBox
        Me.cboCondition = New System.Windows.Forms.ComboBox
        Me.lblCondition = New System.Windows.Forms.Label
        Me.LblFieldValue = New System.Windows.Forms.Label
        Me.LvwConditionList = New System.Windows.Forms.ListView
        Me.ColumnHeader0 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdDel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.chcFieldValue = New KHCSharpLibrary.Combos.CheckCombo
        Me.cboRelation = New System.Windows.Forms.ComboBox
        Me.LblRelation = New System.Windows.Forms.Label
        Me.LblResource = New System.Windows.Forms.Label
        Me.cboResource = New System.Windows.Forms.ComboBox
        Me.GrpInput = New System.Windows.Forms.GroupBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.GrpInput.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblField
        '
        Me.lblField.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblField.Location = New System.Drawing.Point(8, 18)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(72, 22)
        Me.lblField.TabIndex = 12
        Me.lblField.Text = "查找项目:"
        '
        'cboField
        '
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboField.Location = New System.Drawing.Point(78, 15)
        Me.cboField.Name = "cboField"
        Me.cboField.Size = New System.Drawing.Size(280, 22)
        Me.cboField.TabIndex = 0
        '
        'cboCondition
        '
        Me.cboCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCondition.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboCondition.Location = New System.Drawing.Point(78, 45)
        Me.cboCondition.Name = "cboCondition"
        Me.cboCondition.Size = New System.Drawing.Size(280, 22)
        Me.cboCondition.TabIndex = 1
        '
        'lblCondition
        '
        Me.lblCondition.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblCondition.Location = New System.Drawing.Point(8, 48)
        Me.lblCondition.Name = "lblCondition"
        Me.lblCondition.Size = New System.Drawing.Size(72, 22)
        Me.lblCondition.TabIndex = 13
        Me.lblCondition.Text = "匹配条件:"
        '
        'LblFieldValue
        '
        Me.LblFieldValue.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblFieldValue.Location = New System.Drawing.Point(8, 78)
        Me.LblFieldValue.Name = "LblFieldValue"
        Me.LblFieldValue.Size = New System.Drawing.Size(72, 22)
        Me.LblFieldValue.TabIndex = 14
        Me.LblFieldValue.Text = "匹配内容:"
        '
        'LvwConditionList
        '
        Me.LvwConditionList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader0, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.LvwConditionList.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LvwConditionList.Location = New System.Drawing.Point(4, 183)
        Me.LvwConditionList.Name = "LvwConditionList"
        Me.LvwConditionList.Size = New System.Drawing.Size(452, 230)
        Me.LvwConditionList.TabIndex = 8
        Me.LvwConditionList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader0
        '
        Me.ColumnHeader0.Text = "连接关系"
        Me.ColumnHeader0.Width = 78
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "项目名称"
        Me.ColumnHeader1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "匹配条件"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader2.Width = 80
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "匹配内容"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader3.Width = 190
        '
        'cmdAdd
        '
        Me.cmdAdd.Enabled = False
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdd.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAdd.Location = New System.Drawing.Point(374, 46)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(80, 28)
        Me.cmdAdd.TabIndex = 4
        Me.cmdAdd.Text = "添  加"
        Me.cmdAdd.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'cmdDel
        '
        Me.cmdDel.Enabled = False
        Me.cmdDel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDel.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdDel.Image = CType(resources.GetObject("cmdDel.Image"), System.Drawing.Image)
        Me.cmdDel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDel.Location = New System.Drawing.Point(374, 80)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(80, 28)
        Me.cmdDel.TabIndex = 5
        Me.cmdDel.Text = "删  除"
        Me.cmdDel.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Enabled = False
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOk.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdOk.Image = CType(resources.GetObject("cmdOk.Image"), System.Drawing.Image)
        Me.cmdOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOk.Location = New System.Drawing.Point(374, 114)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 28)
        Me.cmdOk.TabIndex = 6
        Me.cmdOk.Text = "确  定"
        Me.cmdOk.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(374, 148)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 28)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "取  消"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'chcFieldValue
        '
        Me.chcFieldValue.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chcFieldValue.IsHightlited = True
        Me.chcFieldValue.Location = New System.Drawing.Point(78, 75)
        Me.chcFieldValue.Name = "chcFieldValue"
        Me.chcFieldValue.Size = New System.Drawing.Size(280, 23)
        Me.chcFieldValue.TabIndex = 2
        Me.chcFieldValue.TreeImageList = Nothing
        '
        'cboRelation
        '
        Me.cboRelation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelation.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboRelation.Location = New System.Drawing.Point(78, 105)
        Me.cboRelation.Name = "cboRelation"
        Me.cboRelation.Size = New System.Drawing.Size(280, 22)
        Me.cboRelation.TabIndex = 3
        '
        'LblRelation
        '
        Me.LblRelation.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblRelation.Location = New System.Drawing.Point(8, 108)
        Me.LblRelation.Name = "LblRelation"
        Me.LblRelation.Size = New System.Drawing.Size(72, 22)
        Me.LblRelation.TabIndex = 15
        Me.LblRelation.Text = "连接关系:"
        '
        'LblResource
        '
        Me.LblResource.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblResource.Location = New System.Drawing.Point(12, 15)
        Me.LblResource.Name = "LblResource"
        Me.LblResource.Size = New System.Drawing.Size(72, 15)
        Me.LblResource.TabIndex = 11
        Me.LblResource.Text = "历史条件:"
        '
        'cboResource
        '
        Me.cboResource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboResource.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboResource.Location = New System.Drawing.Point(82, 12)
        Me.cboResource.Name = "cboResource"
        Me.cboResource.Size = New System.Drawing.Size(280, 22)
        Me.cboResource.TabIndex = 9
        '
        'GrpInput
        '
        Me.GrpInput.Controls.Add(Me.cboCondition)
        Me.GrpInput.Controls.Add(Me.cboField)
        Me.GrpInput.Controls.Add(Me.cboRelation)
        Me.GrpInput.Controls.Add(Me.chcFieldValue)
        Me.GrpInput.Controls.Add(Me.lblField)
        Me.GrpInput.Controls.Add(Me.LblFieldValue)
        Me.GrpInput.Controls.Add(Me.lblCondition)
        Me.GrpInput.Controls.Add(Me.LblRelation)
        Me.GrpInput.Location = New System.Drawing.Point(4, 41)
        Me.GrpInput.Name = "GrpInput"
        Me.GrpInput.Size = New System.Drawing.Size(366, 136)
        Me.GrpInput.TabIndex = 0
        Me.GrpInput.TabStop = False
        '
        'cmdSave
        '
        Me.cmdSave.Enabled = False
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSave.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSave.Location = New System.Drawing.Point(374, 10)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(80, 28)
        Me.cmdSave.TabIndex = 10
        Me.cmdSave.Text = "保  存"
        Me.cmdSave.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'FrmFieldFind
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(459, 416)
        Me.Controls.Add(Me.GrpInput)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cboResource)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.LvwConditionList)
        Me.Controls.Add(Me.LblResource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFieldFind"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "设置过滤条件"
        Me.GrpInput.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
