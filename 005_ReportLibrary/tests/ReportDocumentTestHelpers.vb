Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

''' <summary>
''' Helpers for the ReportDocument tests: a staff table, a report on it set up as a host sets it,
''' and its pages printed through a PreviewPrintController, in which drawn text is found by its
''' pixels (text drawn alone with the same font gives the same pixels on the page).
''' </summary>
Friend Module ReportDocumentTestHelpers
    ''' <summary>
    ''' n staff (n up to 99): 部门 (the first half 销售部, the rest 财务部), 组 (一组/二组 in turns),
    ''' 姓名 员工01…, 金额 (Decimal, i × 10.5), 日期 (DateTime).
    ''' </summary>
    Friend Function StaffTable(ByVal n As Integer) As DataTable
        Dim t As New DataTable("Staff")
        t.Columns.Add("部门", GetType(String))
        t.Columns.Add("组", GetType(String))
        t.Columns.Add("姓名", GetType(String))
        t.Columns.Add("金额", GetType(Decimal))
        t.Columns.Add("日期", GetType(Date))
        For i As Integer = 1 To n
            t.Rows.Add(If(i <= (n + 1) \ 2, "销售部", "财务部"), If(i Mod 2 = 1, "一组", "二组"), StaffName(i), i * 10.5D, New Date(2026, 12, 15))
        Next
        Return t
    End Function

    Friend Function StaffName(ByVal i As Integer) As String
        Return "员工" & i.ToString("00")
    End Function

    Friend Function StaffReport(ByVal table As DataTable) As ReportDocument
        Dim rd As New ReportDocument(table)
        rd.ReportName = "员工报表"
        rd.PageTitle = "员工金额表"
        rd.PaperCols = 1
        rd.GridPrintFields = "部门,组,姓名,金额,日期"
        rd.GridSelectStyle = "部门=Dept,组=Team,姓名=Name,金额=Amount,金额.Dec=2,日期=Date"
        Return rd
    End Function

    ''' <summary>
    ''' Prints rd through a PreviewPrintController and returns its pages; a message box on the way
    ''' fails the test.
    ''' </summary>
    Friend Function PreviewPages(ByVal rd As PrintDocument) As List(Of Page)
        Dim controller As New PreviewPrintController()
        rd.PrintController = controller
        Assert.Empty(MessagesDuring(AddressOf rd.Print))
        Dim pages As New List(Of Page)
        For Each info As PreviewPageInfo In controller.GetPreviewPageInfo()
            pages.Add(New Page(CType(info.Image, Bitmap)))
        Next
        Return pages
    End Function

    ''' <summary>
    ''' Runs action; the message boxes (or other forms) that it opens are closed, and their texts
    ''' returned.
    ''' </summary>
    Friend Function MessagesDuring(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Using timer As New Timer()
            timer.Interval = 200
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If f.Visible AndAlso Not before.Contains(f) Then texts.Add(MessageText(f)) : f.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>
    ''' Presses the preview's added toolbar button whose ToolTipText is tip, as its toolbar raises the
    ''' click.
    ''' </summary>
    Friend Sub PressButton(ByVal preview As Form, ByVal tip As String)
        Dim bar As ToolBar = preview.Controls.OfType(Of ToolBar)().Single()
        Dim button As ToolBarButton = bar.Buttons.Cast(Of ToolBarButton)().Single(Function(b) b.ToolTipText = tip)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(bar, New Object() {New ToolBarButtonClickEventArgs(button)})
    End Sub

    Friend Function Bold(ByVal f As Font) As Font
        Return New Font(f.Name, f.Size, FontStyle.Bold, f.Unit)
    End Function

    ''' <summary>
    ''' The font of the page number (the footer font at 80%).
    ''' </summary>
    Friend Function PageNumberFont(ByVal rd As ReportDocument) As Font
        Return New Font(rd.FontFooter.Name, rd.FontFooter.Size * 0.8F)
    End Function

    ''' <summary>
    ''' How many times text appears on the pages, in font.
    ''' </summary>
    Friend Function CountText(ByVal pages As IEnumerable(Of Page), ByVal text As String, ByVal font As Font) As Integer
        Dim n As Integer = 0
        For Each p As Page In pages
            n += p.Find(text, font).Count
        Next
        Return n
    End Function
End Module

''' <summary>
''' A printed page as grey levels, one pixel to 1/100 inch.
''' </summary>
Friend Class Page
    Public ReadOnly Gray As Byte(,)
    Public ReadOnly Image As Bitmap

    Public Sub New(ByVal image As Bitmap)
        Me.Image = image
        Gray = GrayOf(image)
    End Sub

    Public ReadOnly Property Width As Integer
        Get
            Return Gray.GetLength(0)
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return Gray.GetLength(1)
        End Get
    End Property

    Public Shared Function GrayOf(ByVal image As Bitmap) As Byte(,)
        Using bmp As New Bitmap(image)
            Dim data As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
            Dim bytes(data.Stride * bmp.Height - 1) As Byte
            Marshal.Copy(data.Scan0, bytes, 0, bytes.Length)
            bmp.UnlockBits(data)
            Dim g(bmp.Width - 1, bmp.Height - 1) As Byte
            For y As Integer = 0 To bmp.Height - 1
                For x As Integer = 0 To bmp.Width - 1
                    Dim i As Integer = y * data.Stride + x * 4
                    g(x, y) = CByte((CInt(bytes(i)) + bytes(i + 1) + bytes(i + 2)) \ 3)
                Next
            Next
            Return g
        End Using
    End Function

    ''' <summary>
    ''' The pixels of text drawn alone in font, cut to its ink.
    ''' </summary>
    Public Shared Function TextPixels(ByVal text As String, ByVal font As Font) As Byte(,)
        Dim g(,) As Byte
        Using bmp As New Bitmap(1400, 120), gr As Graphics = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            gr.DrawString(text, font, Brushes.Black, 5, 5)
            g = GrayOf(bmp)
        End Using
        Dim x0 As Integer = Integer.MaxValue, y0 As Integer = Integer.MaxValue, x1 As Integer = -1, y1 As Integer = -1
        For y As Integer = 0 To g.GetLength(1) - 1
            For x As Integer = 0 To g.GetLength(0) - 1
                If g(x, y) < 128 Then x0 = Math.Min(x0, x) : y0 = Math.Min(y0, y) : x1 = Math.Max(x1, x) : y1 = Math.Max(y1, y)
            Next
        Next
        Dim t(x1 - x0, y1 - y0) As Byte
        For y As Integer = y0 To y1
            For x As Integer = x0 To x1
                t(x - x0, y - y0) = g(x, y)
            Next
        Next
        Return t
    End Function

    ''' <summary>
    ''' The top left corners of the ink of text wherever it is drawn on the page in font, top to
    ''' bottom: where the grey levels differ by at most meanDiff a pixel on average.
    ''' </summary>
    Public Function Find(ByVal text As String, ByVal font As Font, Optional ByVal meanDiff As Integer = 2) As List(Of Point)
        Dim t(,) As Byte = TextPixels(text, font)
        Dim tw As Integer = t.GetLength(0), th As Integer = t.GetLength(1)
        Dim limit As Integer = meanDiff * tw * th
        ' The first dark pixel of the text rules out most places at once.
        Dim ax As Integer = -1, ay As Integer = 0
        For y As Integer = 0 To th - 1
            For x As Integer = 0 To tw - 1
                If ax < 0 AndAlso t(x, y) < 64 Then ax = x : ay = y
            Next
        Next
        Dim found As New List(Of Point)
        For py As Integer = 0 To Height - th
            For px As Integer = 0 To Width - tw
                If Gray(px + ax, py + ay) > 128 Then Continue For
                Dim diff As Integer = 0
                For y As Integer = 0 To th - 1
                    For x As Integer = 0 To tw - 1
                        diff += Math.Abs(CInt(Gray(px + x, py + y)) - t(x, y))
                    Next
                    If diff > limit Then Exit For
                Next
                If diff <= limit Then found.Add(New Point(px, py))
            Next
        Next
        Return found
    End Function

    Public Function Has(ByVal text As String, ByVal font As Font) As Boolean
        Return Find(text, font).Count > 0
    End Function

    Public Sub Save(ByVal path As String)
        Image.Save(path, Imaging.ImageFormat.Png)
    End Sub
End Class
