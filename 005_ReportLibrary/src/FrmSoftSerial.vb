' Registers the software serial number. On load the form shows the user number held in
' strSoftUserNumber. On OK it compares the trimmed entry with KhSoftSerialNumber computed from
' that user number. A match is written under LocalMachine in the registry and the form closes with
' DialogResult OK, while a third mismatch closes it with Cancel. strSoftSerialNumber keeps the
' last entry either way.
Imports KHPublicLibrary.PublicSystem

''' -----------------------------------------------------------------------------
''' Project	 : ReportLibrary
''' Class	 : ReportLibrary.FrmSoftSerial
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 软件序列号登记窗体
''' </summary>
''' -----------------------------------------------------------------------------
Public Class FrmSoftSerial
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        '此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

#End Region

    ''' <summary>
    ''' Counts mismatched entries for this form instance and is never reset, so the three-attempt
    ''' limit covers the whole time the dialog is open.
    ''' </summary>
    Private intSoftSerialErrorCount As Integer = 0

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 点击 BtnCancel 触发此事件, 放弃注册软件
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' When the form is shown with ShowDialog, closing it this way hands Cancel back to the
        ' caller.
        Me.Close()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 点击 BtnOk 触发此事件, 判断输入的软件序列号是否正确,以决定是否进入系统
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        strSoftSerialNumber = Trim(TxtSoftSerialNumber.Text)
        ' The comparison is exact and case-sensitive; only surrounding spaces are removed by Trim.
        If strSoftSerialNumber = KhSoftSerialNumber(strSoftUserNumber) Then '确定
            Me.Visible = False
            KhSetRegValue(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\RENTARA", "SoftSerialNumber", strSoftSerialNumber)
            MessageBox.Show("软件序列号输入正确,请保管好您的序列号！", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            intSoftSerialErrorCount = intSoftSerialErrorCount + 1
            ' For example, the first wrong entry sets the count to 1 and the warning reports 2
            ' tries left, and the third wrong entry reaches 3 and ends the dialog.
            If intSoftSerialErrorCount >= 3 Then
                Me.Visible = False
                MessageBox.Show("输入软件序列号不正确!!! " & vbLf & "请致信'support@vendor.example'确认你的序列号.", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Else
                MessageBox.Show("输入软件序列号不正确!!! " & vbLf & "还有 " & 3 - intSoftSerialErrorCount & " " & "次" & "输" & "入" & "机" & "会" & ".", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.TxtSoftSerialNumber.Focus()
            End If
        End If
    End Sub


    Private Sub FrmSerial_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Removing the control box drops the title-bar close button, leaving BtnOk and BtnCancel
        ' as the buttons that end the dialog.
        Me.ControlBox = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.TxtUserSerialNumber.Text = strSoftUserNumber
        Me.TxtSoftSerialNumber.Text = ""
    End Sub

End Class
