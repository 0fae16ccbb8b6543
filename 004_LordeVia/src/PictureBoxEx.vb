' Shows one picture centred and fitted inside a framed user control, with a right-click menu to
' import, export, delete, scan, print, paste and copy it. PictureBox1 fills the control as the
' frame and PictureBox2 holds the image. Every way of loading a picture goes through
' AutoAlignImage, which sizes and places PictureBox2 inside PictureBox1. Loading, pasting,
' deleting and setting Image raise ImageChange so a host can store the picture, and
' ScanProgramPathChange lets it keep the chosen scan program. The menu items are enabled anew each
' time the menu opens, from the clipboard, from whether an image is shown, and from EditMode.
Imports System.Drawing.Printing

Public Class PictureBoxEx
    ''' <summary>
    ''' Applied to the frame PictureBox1 both when set and on every resize; PictureBox2 is always
    ''' left borderless.
    ''' </summary>
    Private _BorderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    ''' <summary>
    ''' Read only when the right-click menu opens, so a change shows up the next time the menu is
    ''' shown.
    ''' </summary>
    Private _EditMode As Boolean = True


    Public Event ScanProgramPathChange(ByVal sender As Object, ByVal ScanProgramPath As String)
    Public Event ImageChange(ByVal sender As Object, ByVal NewImage As Image)

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

#End Region
#Region "属性设置"
    ''' <summary>
    ''' 控件的边框样式
    ''' </summary>
    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return Me._BorderStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            Me._BorderStyle = Value
            Me.PictureBox1.BorderStyle = Me._BorderStyle
        End Set
    End Property
    ''' <summary>
    ''' 显示的图像
    ''' </summary>
    Public Property Image() As Image
        Get
            Return Me.PictureBox2.Image
        End Get
        Set(ByVal Value As Image)
            ' Going through AutoAlignImage gives the same fitting as a menu load, and the change
            ' is then announced with ImageChange.
            Me.AutoAlignImage(Value)
            RaiseEvent ImageChange(Me, Me.PictureBox2.Image)
        End Set
    End Property
    ''' <summary>
    ''' 扫描图片的程序路径
    ''' </summary>
    Dim _ScanProgramPath As String
    Public Property ScanProgramPath() As String
        Get
            Return _ScanProgramPath
        End Get
        Set(ByVal Value As String)
            _ScanProgramPath = Value
            ' Raised on every set, even when the value is unchanged.
            RaiseEvent ScanProgramPathChange(Me, _ScanProgramPath)
        End Set
    End Property
    ''' <summary>
    ''' 是否处于编辑状态
    ''' </summary>
    Public Property EditMode() As Boolean
        Get
            Return _EditMode
        End Get
        Set(ByVal Value As Boolean)
            _EditMode = Value
        End Set
    End Property
#End Region
#Region "图片框Resize事件将图片的大小装至中部"
    ''' <summary>
    ''' 图片框Resize事件将图片的大小装至中部
    ''' </summary>
    Private Sub PictureBoxEx_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Me.PictureBox1.Left = 0 'PictureBox1的位置与大小和UserControl相等
        Me.PictureBox1.Top = 0
        Me.PictureBox1.Width = Me.Width
        Me.PictureBox1.Height = Me.Height
        Me.PictureBox1.BorderStyle = Me._BorderStyle

        '图片放于PictureBox1中正中
        Me.PictureBox2.Width = CInt(Me.Width / 2)
        Me.PictureBox2.Height = CInt(Me.Height / 2)
        Me.PictureBox2.Left = CInt((Me.PictureBox1.Width - Me.PictureBox2.Width) / 2)
        Me.PictureBox2.Top = CInt((Me.PictureBox1.Height - Me.PictureBox2.Height) / 2)
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.None 'PictureBox2无边框
        ' A loaded picture is fitted to the new size again.
        If Me.PictureBox2.Image IsNot Nothing Then Me.AutoAlignImage(Me.PictureBox2.Image)
    End Sub
#End Region

    ''' <summary>
    ''' 导入图片
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click

        Dim opf As New OpenFileDialog()
        opf.Filter = "图片文件(*.jpg;*.bmp;*.gif;*.ico)|*.jpg;*.bmp;*.gif;*.ico"
        If opf.ShowDialog() = DialogResult.OK Then
            Try
                ' A file that cannot be read goes to the Catch, which leaves the current picture
                ' in place and raises no event.
                Me.AutoAlignImage(System.Drawing.Image.FromFile(opf.FileName))
                RaiseEvent ImageChange(Me, Me.PictureBox2.Image)
            Catch ex As Exception
                MessageBox.Show("导入图片时发生错误,错误信息为:" + ex.Message, "导入图片", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
        opf.Dispose()
    End Sub

    ''' <summary>
    ''' 导出图片
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem2.Click
        Dim sf As New SaveFileDialog
        sf.Filter = "JPEG文件(*.jpg)|*.jpg|BMP文件(*.bmp)|*.bmp|GIF文件(*.gif)|*.gif|所有文件(*.*)|*.*"
        Try
            If sf.ShowDialog() = DialogResult.OK Then
                ' FilterIndex is 1-based and follows the filter order above; the fourth choice,
                ' all files, saves without a format argument, so the typed extension does not
                ' choose the encoding.
                If sf.FilterIndex = 1 Then
                    Me.PictureBox2.Image.Save(sf.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                ElseIf sf.FilterIndex = 2 Then
                    Me.PictureBox2.Image.Save(sf.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                ElseIf sf.FilterIndex = 3 Then
                    Me.PictureBox2.Image.Save(sf.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                Else
                    Me.PictureBox2.Image.Save(sf.FileName)
                End If
            End If
            sf.Dispose()
        Catch ex As Exception
            ' Disposed here as well because Exit Sub leaves before the normal path's Dispose.
            sf.Dispose()
            MessageBox.Show("保存文件时发生错误,错误信息为:" + ex.Message, "保存文件", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' 删除图片
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem3.Click
        If MessageBox.Show("确定删除当前图片吗？", "操作提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Me.PictureBox2.Image = Nothing
            ' Export, delete, print and copy need an image, so they are switched off at once; the
            ' popup handler also works them out again on each open.
            Me.MenuItem2.Enabled = False
            Me.MenuItem3.Enabled = False
            Me.MenuItem5.Enabled = False
            Me.MenuItem8.Enabled = False
            RaiseEvent ImageChange(Me, Me.PictureBox2.Image)
        End If
    End Sub

    ''' <summary>
    ''' 自动处理图片
    ''' </summary>
    Private Sub AutoAlignImage(ByVal Pic As Image)
        ' AutoSize first makes PictureBox2 the image's natural size, which the checks below
        ' compare with the frame.
        Me.PictureBox2.SizeMode = PictureBoxSizeMode.AutoSize
        Me.PictureBox2.Image = Pic
        ' Mono puts the earlier size back when AutoSize ends, so the image's size is kept by hand.
        Dim imageSize As Size = Me.PictureBox2.Size
        Me.PictureBox2.SizeMode = PictureBoxSizeMode.Normal
        Me.PictureBox2.Size = imageSize

        ' The 4-pixel margin leaves 2 pixels on each side inside the frame's border.
        If (Me.PictureBox2.Width > Me.PictureBox1.Width - 4) Or (Me.PictureBox2.Height > Me.PictureBox1.Height - 4) Then
            ' Fit to width when the scaled height still fits. Otherwise fit to height.
            If (Me.PictureBox2.Height * Me.PictureBox1.Width / Me.PictureBox2.Width) < Me.PictureBox1.Height Then
                Me.PictureBox2.Left = 2
                ' Height is set before Width because its formula reads the old Width. Example: an
                ' 800x400 image in a 400x300 frame scales to height 400*400/800 = 200 < 300, so
                ' Height = 200 - 4 = 196, Width = 396, Top = (300 - 196) / 2 = 52.
                Me.PictureBox2.Height = CInt((Me.PictureBox2.Height * Me.PictureBox1.Width) / Me.PictureBox2.Width) - 4
                Me.PictureBox2.Width = Me.PictureBox1.Width - 4
                Me.PictureBox2.Top = CInt((Me.PictureBox1.Height - Me.PictureBox2.Height) / 2)
            Else
                Me.PictureBox2.Top = 2
                ' Same order here, with Width computed from the unchanged Height, e.g. 400x800 in
                ' 400x300 gives Width = 400*300/800 - 4 = 146, Height = 296, Left = (400 - 146) /
                ' 2 = 127.
                Me.PictureBox2.Width = CInt((Me.PictureBox2.Width * Me.PictureBox1.Height) / Me.PictureBox2.Height) - 4
                Me.PictureBox2.Height = Me.PictureBox1.Height - 4
                Me.PictureBox2.Left = CInt((Me.PictureBox1.Width - Me.PictureBox2.Width) / 2)
            End If
            ' StretchImage draws the whole image into the box, so the ratio is kept only through
            ' the sizes computed above.
            Me.PictureBox2.SizeMode = PictureBoxSizeMode.StretchImage '显示时最大化显示，不改变高宽比例
            Me.PictureBox2.Refresh()
        Else
            ' An image that fits is shown at natural size and only centred, e.g. 100x50 in 400x300
            ' goes to (150, 125); CInt rounds halves to the even number.
            Me.PictureBox2.Left = CInt((Me.PictureBox1.Width - Me.PictureBox2.Width) / 2)
            Me.PictureBox2.Top = CInt((Me.PictureBox1.Height - Me.PictureBox2.Height) / 2)
        End If
    End Sub

    ''' <summary>
    ''' 扫描图片
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem4.Click
        ' A stored path that no longer exists on disk does nothing; the program picker is offered
        ' only when no path is stored.
        If _ScanProgramPath <> Nothing Then
            If IO.File.Exists(_ScanProgramPath) = True Then
                ' The quotes keep a path with spaces as a single program name; Shell starts it and
                ' returns without waiting for it.
                Shell(ControlChars.Quote & _ScanProgramPath & ControlChars.Quote, AppWinStyle.NormalFocus)
            Else
                Exit Sub
            End If
        Else
            Dim OpenFile As OpenFileDialog
            OpenFile = New OpenFileDialog
            OpenFile.Title = "选择扫描图片程序"
            OpenFile.Filter = "应用程序|*.exe"
            If OpenFile.ShowDialog = DialogResult.OK Then
                ' Set through the property, so ScanProgramPathChange lets the host keep the path.
                Me.ScanProgramPath = OpenFile.FileName
                Shell(ControlChars.Quote & _ScanProgramPath & ControlChars.Quote, AppWinStyle.NormalFocus)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 打印图片
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem5.Click
        Dim printDialog1 As PrintDialog
        Dim pd As New System.Drawing.Printing.PrintDocument
        printDialog1 = New PrintDialog
        printDialog1.Document = pd

        If printDialog1.ShowDialog = DialogResult.OK Then
            ' The PrintPage handler is attached to this new PrintDocument only after OK, so a
            ' cancelled dialog prints nothing.
            AddHandler pd.PrintPage, AddressOf pd_PrintPage
            pd.Print()
        End If
        printDialog1.Dispose()
        pd.Dispose()
    End Sub
    ''' <summary>
    ''' 粘贴图片
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem7.Click
        Dim iData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
        ' Reached from the menu only when the popup enabled Paste, which needs a Bitmap on the
        ' clipboard.
        Me.AutoAlignImage(CType(iData.GetData(GetType(System.Drawing.Bitmap)), System.Drawing.Image))
        RaiseEvent ImageChange(Me, Me.PictureBox2.Image)
    End Sub

    ''' <summary>
    ''' 复制图片
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem8.Click
        ' The True argument keeps the copied image on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(New System.Windows.Forms.DataObject(Me.PictureBox2.Image), True)
    End Sub


#Region "Private Sub pd_PrintPage"
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        ' One page is printed with the image unscaled, its top-left corner 50 page units in from
        ' the page's top-left.
        ev.Graphics.DrawImage(Me.PictureBox2.Image, 50, 50)
    End Sub
#End Region

    ''' <summary>
    ''' 鼠标右键菜单
    ''' </summary>
    Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles RightClickMenu.Popup
        Dim iData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
        '如果含有Bitmap格式的，则说明可以粘贴
        If iData IsNot Nothing AndAlso iData.GetDataPresent(GetType(System.Drawing.Bitmap)) And Me._EditMode Then
            Me.MenuItem7.Enabled = True
        Else
            Me.MenuItem7.Enabled = False
        End If
        If Me.PictureBox2.Image Is Nothing Then
            Me.MenuItem2.Enabled = False
            Me.MenuItem3.Enabled = False
            Me.MenuItem5.Enabled = False
            Me.MenuItem8.Enabled = False
        Else
            Me.MenuItem2.Enabled = True
            Me.MenuItem3.Enabled = True
            Me.MenuItem5.Enabled = True
            Me.MenuItem8.Enabled = True
        End If
        ' This block runs last, so in view mode it overrides the delete item enabled above; in
        ' edit mode delete keeps the image-based state.
        If Not Me._EditMode Then
            Me.MenuItem1.Enabled = False
            Me.MenuItem3.Enabled = False
            Me.MenuItem4.Enabled = False
        Else
            Me.MenuItem1.Enabled = True
            Me.MenuItem4.Enabled = True
        End If
    End Sub
End Class
