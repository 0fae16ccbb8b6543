<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSoftSerial
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmSoftSerial))
        Me.lblUserSerialNumber = New System.Windows.Forms.Label()
        Me.lblsoftSerialNumber = New System.Windows.Forms.Label()
        Me.TxtUserSerialNumber = New System.Windows.Forms.TextBox()
        Me.TxtSoftSerialNumber = New System.Windows.Forms.TextBox()
        Me.PicUserSerialNumber = New System.Windows.Forms.PictureBox()
        Me.PicSoftSerialNumber = New System.Windows.Forms.PictureBox()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblUserSerialNumber
        '
        Me.lblUserSerialNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblUserSerialNumber.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblUserSerialNumber.ForeColor = System.Drawing.Color.Blue
        Me.lblUserSerialNumber.Location = New System.Drawing.Point(33, 18)
        Me.lblUserSerialNumber.Name = "lblUserSerialNumber"
        Me.lblUserSerialNumber.Size = New System.Drawing.Size(98, 24)
        Me.lblUserSerialNumber.TabIndex = 0
        Me.lblUserSerialNumber.Text = "用户序列号:"
        '
        'lblsoftSerialNumber
        '
        Me.lblsoftSerialNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblsoftSerialNumber.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblsoftSerialNumber.ForeColor = System.Drawing.Color.Blue
        Me.lblsoftSerialNumber.Location = New System.Drawing.Point(33, 58)
        Me.lblsoftSerialNumber.Name = "lblsoftSerialNumber"
        Me.lblsoftSerialNumber.Size = New System.Drawing.Size(98, 24)
        Me.lblsoftSerialNumber.TabIndex = 1
        Me.lblsoftSerialNumber.Text = "软件序列号:"
        '
        'TxtUserSerialNumber
        '
        Me.TxtUserSerialNumber.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TxtUserSerialNumber.Location = New System.Drawing.Point(133, 16)
        Me.TxtUserSerialNumber.Name = "TxtUserSerialNumber"
        Me.TxtUserSerialNumber.ReadOnly = True
        Me.TxtUserSerialNumber.Size = New System.Drawing.Size(138, 26)
        Me.TxtUserSerialNumber.TabIndex = 3
        Me.TxtUserSerialNumber.Text = ""
        '
        'TxtSoftSerialNumber
        '
        Me.TxtSoftSerialNumber.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TxtSoftSerialNumber.Location = New System.Drawing.Point(133, 56)
        Me.TxtSoftSerialNumber.Name = "TxtSoftSerialNumber"
        Me.TxtSoftSerialNumber.Size = New System.Drawing.Size(138, 26)
        Me.TxtSoftSerialNumber.TabIndex = 0
        Me.TxtSoftSerialNumber.Text = ""
        '
        'PicUserSerialNumber
        '
        Me.PicUserSerialNumber.Image = CType(resources.GetObject("PicUserSerialNumber.Image"), System.Drawing.Image)
        Me.PicUserSerialNumber.Location = New System.Drawing.Point(8, 19)
        Me.PicUserSerialNumber.Name = "PicUserSerialNumber"
        Me.PicUserSerialNumber.Size = New System.Drawing.Size(18, 24)
        Me.PicUserSerialNumber.TabIndex = 4
        Me.PicUserSerialNumber.TabStop = False
        '
        'PicSoftSerialNumber
        '
        Me.PicSoftSerialNumber.Image = CType(resources.GetObject("PicSoftSerialNumber.Image"), System.Drawing.Image)
        Me.PicSoftSerialNumber.Location = New System.Drawing.Point(8, 59)
        Me.PicSoftSerialNumber.Name = "PicSoftSerialNumber"
        Me.PicSoftSerialNumber.Size = New System.Drawing.Size(18, 24)
        Me.PicSoftSerialNumber.TabIndex = 5
        Me.PicSoftSerialNumber.TabStop = False
        '
        'BtnOk
        '
        Me.BtnOk.BackColor = System.Drawing.Color.PaleTurquoise
        Me.BtnOk.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnOk.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.BtnOk.ForeColor = System.Drawing.Color.Red
        Me.BtnOk.Location = New System.Drawing.Point(280, 16)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(70, 28)
        Me.BtnOk.TabIndex = 1
        Me.BtnOk.Text = "确  定"
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.Color.PaleTurquoise
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnCancel.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.BtnCancel.ForeColor = System.Drawing.Color.Red
        Me.BtnCancel.Location = New System.Drawing.Point(280, 56)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(70, 28)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "放  弃"
        '
        'FrmSoftSerial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.PapayaWhip
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(360, 93)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.PicSoftSerialNumber)
        Me.Controls.Add(Me.PicUserSerialNumber)
        Me.Controls.Add(Me.TxtSoftSerialNumber)
        Me.Controls.Add(Me.TxtUserSerialNumber)
        Me.Controls.Add(Me.lblsoftSerialNumber)
        Me.Controls.Add(Me.lblUserSerialNumber)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSoftSerial"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "登记软件序列号"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents lblsoftSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblUserSerialNumber As System.Windows.Forms.Label
    Friend WithEvents PicSoftSerialNumber As System.Windows.Forms.PictureBox
    Friend WithEvents PicUserSerialNumber As System.Windows.Forms.PictureBox
    Friend WithEvents TxtSoftSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents TxtUserSerialNumber As System.Windows.Forms.TextBox
End Class
