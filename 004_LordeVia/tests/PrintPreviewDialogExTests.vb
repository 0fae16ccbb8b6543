Imports System.Drawing.Printing

''' <summary>
''' PrintPreviewDialogEx as ReportDocument builds it: four images, five added buttons (one a
''' separator), one handler for all of them, and RePreview's Document and Show while it is open;
''' a click on each added button, and the dialog's print button.
''' </summary>
Public Class PrintPreviewDialogExTests
    ''' <summary>
    ''' Counts the pages drawn by this test's print handlers. The first test never resets it, so
    ''' each render adds to it. The third test sets it back to zero at each BeginPrint.
    ''' </summary>
    Private m_Pages As Integer

    ''' <summary>
    ''' Draws one labelled page per print run. HasMorePages stays false, so a preview renders
    ''' exactly one page and raises m_Pages by one.
    ''' </summary>
    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        m_Pages += 1
        e.Graphics.DrawString("第" & m_Pages & "页", SystemFonts.DefaultFont, Brushes.Black, 50, 50)
    End Sub

    ''' <summary>
    ''' Image i of the list gets colour i, so the pixel at (8,8) of any image shows which index a
    ''' button resolved to: 0 is red and 3 is yellow.
    ''' </summary>
    Private Shared ReadOnly ImageColours As Color() = {Color.Red, Color.Lime, Color.Blue, Color.Yellow}

    ''' <summary>
    ''' Fills the caller's five-slot array, which must be declared as buttons(4), and returns a
    ''' dialog that holds those buttons and the coloured images.
    ''' </summary>
    Private Shared Function NewDialog(ByVal buttons As ToolBarButton()) As PrintPreviewDialogEx
        Dim images As New ImageList()
        For Each colour As Color In ImageColours
            Dim bmp As New Bitmap(16, 16)
            ' Clearing the whole 16x16 bitmap makes every pixel the colour, so the centre pixel
            ' checked by the tests is that colour.
            Graphics.FromImage(bmp).Clear(colour)
            images.Images.Add(bmp)
        Next
        Dim tips As String() = {"页面设置", "项目设置", "过滤条件", Nothing, "输出到文件"}
        ' The -1 at the separator's slot is never read, because a slot with no tip becomes a
        ' separator and keeps its default ImageIndex.
        Dim indexes As Integer() = {0, 1, 2, -1, 3}
        For i As Integer = 0 To 4
            buttons(i) = New ToolBarButton()
            If tips(i) Is Nothing Then
                buttons(i).Style = ToolBarButtonStyle.Separator
            Else
                buttons(i).ImageIndex = indexes(i)
                buttons(i).ToolTipText = tips(i)
            End If
        Next
        Dim dlg As New PrintPreviewDialogEx()
        dlg.AddedButtonsImageList = images
        dlg.AddToolBarButtons(buttons)
        Return dlg
    End Function

    <Fact>
    Public Sub Preview_shows_the_added_buttons_raises_AddedButtonsClick_and_draws_anew_on_Show()
        Dim buttons(4) As ToolBarButton
        Dim dlg As PrintPreviewDialogEx = NewDialog(buttons)
        Dim clicked As New List(Of String)
        AddHandler dlg.AddedButtonsClick, Sub(sender As Object, e As ToolBarButtonClickEventArgs) clicked.Add(e.Button.ToolTipText)
        Dim doc As New PrintDocument()
        AddHandler doc.PrintPage, AddressOf PrintPage
        dlg.Document = doc
        ' The -1 stays only if the action never reached this point, so the later assertion would
        ' fail.
        Dim pagesBefore As Integer = -1
        Dim driver As New DialogDriver(
            Sub(f As Form)
                ' FindControl searches depth first and returns the first ToolBar on the dialog.
                Dim bar As ToolBar = CType(FindControl(f, Function(c) TypeOf c Is ToolBar), ToolBar)
                Dim last As ToolBarButton = buttons(4)
                Assert.Same(bar, last.Parent)
                ' Resolving each added button's index through the toolbar's own ImageList must
                ' give the colour it was built with: yellow for index 3 and red for index 0.
                Assert.Equal(Color.Yellow.ToArgb(), CType(bar.ImageList.Images(last.ImageIndex), Bitmap).GetPixel(8, 8).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), CType(bar.ImageList.Images(buttons(0).ImageIndex), Bitmap).GetPixel(8, 8).ToArgb())
                Assert.Equal(-1, buttons(3).ImageIndex)
                ' The dialog's own buttons raise nothing.
                CallProtected(bar, GetType(ToolBar), "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(1)))
                ' Only this call, for the added button, should reach AddedButtonsClick; the call
                ' on bar.Buttons(1) above should add nothing to clicked.
                CallProtected(bar, GetType(ToolBar), "OnButtonClick", New ToolBarButtonClickEventArgs(last))
                Application.DoEvents()
                ' At this point the first preview has rendered its single page, so the value is 1.
                pagesBefore = m_Pages
                ' ReportDocument.RePreview:
                dlg.Document = doc
                ' Show on the dialog while it is already open should render the document again,
                ' and DoEvents lets that render run before Close ends the modal loop.
                dlg.Show()
                Application.DoEvents()
                dlg.Close()
            End Sub)
        ' ShowDialog blocks here while the driver's timer, run by this modal loop, performs the
        ' action. Check then rethrows any failure from it.
        dlg.ShowDialog()
        driver.Check()
        Assert.Equal(New String() {"输出到文件"}, clicked.ToArray())
        Assert.Equal(1, pagesBefore)
        ' The second render after RePreview raises the count from 1 to 2.
        Assert.Equal(2, m_Pages)
        dlg.Dispose()
    End Sub

    <Fact>
    Public Sub A_click_on_each_added_button_reaches_the_toolbar_and_raises_AddedButtonsClick()
        Dim buttons(4) As ToolBarButton
        Dim dlg As PrintPreviewDialogEx = NewDialog(buttons)
        Dim clicked As New List(Of ToolBarButton)
        AddHandler dlg.AddedButtonsClick, Sub(sender As Object, e As ToolBarButtonClickEventArgs) clicked.Add(e.Button)
        Dim driver As New DialogDriver(
            Sub(f As Form)
                Dim bar As ToolBar = CType(FindControl(f, Function(c) TypeOf c Is ToolBar), ToolBar)
                For Each button As ToolBarButton In buttons
                    ' The separator is skipped, so the expected clicks are buttons 0, 1, 2 and 4
                    ' in that order.
                    If button.Style = ToolBarButtonStyle.Separator Then Continue For
                    ' Integer division gives the centre; for example, a rectangle at X=0 with
                    ' Width=23 gives X=11.
                    Dim centre As New Point(button.Rectangle.X + button.Rectangle.Width \ 2, button.Rectangle.Y + button.Rectangle.Height \ 2)
                    ' No control of the dialog's lies there: the click goes to the toolbar.
                    Assert.Null(bar.GetChildAtPoint(centre))
                    ' Sending mouse down and up to the toolbar itself lets its own hit test map
                    ' the point to a button and raise ButtonClick.
                    CallProtected(bar, GetType(Control), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, centre.X, centre.Y, 0))
                    CallProtected(bar, GetType(Control), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, centre.X, centre.Y, 0))
                Next
                f.Close()
            End Sub)
        dlg.ShowDialog()
        driver.Check()
        Assert.Equal(New ToolBarButton() {buttons(0), buttons(1), buttons(2), buttons(4)}, clicked.ToArray())
        dlg.Dispose()
    End Sub

    <Fact>
    Public Sub The_print_button_prints_the_previewed_document_to_the_PDF_printer()
        Dim buttons(4) As ToolBarButton
        Dim dlg As PrintPreviewDialogEx = NewDialog(buttons)
        Dim doc As New PrintDocument()
        ' Digits only: letters such as "ff" print as one ligature glyph, which pdftotext cannot read.
        Dim marker As String = Date.Now.Ticks.ToString()
        ' Going back one second allows for timestamp rounding, so a PDF written at once still
        ' passes the >= check.
        Dim started As Date = Date.Now.AddSeconds(-1)
        ' The preview and the real print job each start counting from zero.
        AddHandler doc.BeginPrint, Sub() m_Pages = 0
        AddHandler doc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                      m_Pages += 1
                                      e.Graphics.DrawString(marker & " 第" & m_Pages & "页", SystemFonts.DefaultFont, Brushes.Black, 50, 50)
                                      ' After page 1 this asks for another page, and after page 2
                                      ' it stops, so each run renders exactly two pages.
                                      e.HasMorePages = m_Pages < 2
                                  End Sub
        dlg.Document = doc
        Dim driver As New DialogDriver(
            Sub(f As Form)
                ' The preview is drawn first, then its print button is pressed.
                For i As Integer = 1 To 50
                    If m_Pages = 2 Then Exit For
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal(2, m_Pages)
                Dim bar As ToolBar = CType(FindControl(f, Function(c) TypeOf c Is ToolBar), ToolBar)
                ' Button 0 of the toolbar is the dialog's own print button, which sends the
                ' previewed document to the printer.
                CallProtected(bar, GetType(ToolBar), "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(0)))
                f.Close()
            End Sub)
        dlg.ShowDialog()
        driver.Check()
        dlg.Dispose()
        ' cups-pdf writes the job into the owner's ~/PDF: the one with this document's text, of two pages.
        Dim folder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim pdf As String = Nothing
        ' This polls up to 100 × 200 ms, about 20 s, until the printer has written the file.
        For i As Integer = 1 To 100
            ' With "-" as the output, pdftotext writes the text to standard output. Only files
            ' written since started that contain this run's marker are accepted.
            If IO.Directory.Exists(folder) Then pdf = IO.Directory.GetFiles(folder, "*.pdf").FirstOrDefault(Function(file) IO.File.GetLastWriteTime(file) >= started AndAlso Tool("pdftotext", file, "-").Contains(marker))
            If pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.NotNull(pdf)
        ' pdfinfo reports the page count on a "Pages:" line, and it must equal the two pages
        ' printed.
        Assert.Matches("Pages:\s+2\n", Tool("pdfinfo", pdf))
    End Sub

    Private Shared Function Tool(ByVal name As String, ByVal file As String, Optional ByVal args As String = "") As String
        ' The path is quoted so spaces survive, and args follows it.
        Using p As Process = Process.Start(New ProcessStartInfo(name, """" & file & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' Output is read to the end before WaitForExit, so a full pipe cannot block the child
            ' process.
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function
End Class
