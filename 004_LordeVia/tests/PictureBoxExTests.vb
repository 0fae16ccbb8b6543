Imports System.IO

''' <summary>
''' PictureBoxEx driven through its right-click menu and the dialogs it opens.
''' Menu: 0 扫描, 1 导入, 2 导出, 3 打印, 4 -, 5 复制, 6 粘贴, 7 删除.
''' </summary>
Public Class PictureBoxExTests
    ''' <summary>
    ''' The box is 300 by 200 on a shown 400 by 300 form, so fitted sizes are computed against 300
    ''' by 200.
    ''' </summary>
    Private Shared Function NewBox() As PictureBoxEx
        Dim box As New PictureBoxEx()
        box.Size = New Size(300, 200)
        ShowInForm(box, 400, 300)
        Return box
    End Function

    Private Shared Function Menu(ByVal box As PictureBoxEx) As ContextMenu
        ' The context menu belongs to the inner control named PictureBox1. The picture itself is
        ' shown in PictureBox2.
        Return box.Controls("PictureBox1").ContextMenu
    End Function

    Private Shared Sub OpenMenu(ByVal box As PictureBoxEx)
        ' Raising Popup through the protected OnPopup is what updates the items' Enabled states,
        ' as the paste and edit-mode tests check.
        CallProtected(Menu(box), GetType(ContextMenu), "OnPopup", EventArgs.Empty)
    End Sub

    Private Shared Function Shown(ByVal box As PictureBoxEx) As PictureBox
        Return CType(box.Controls("PictureBox2"), PictureBox)
    End Function

    Private Shared Function RedImage(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim bmp As New Bitmap(width, height)
        Graphics.FromImage(bmp).Clear(Color.Red)
        Return bmp
    End Function

    ''' <summary>Answers a file dialog: type list entry, full path, OK button; beforeOk runs just before OK.</summary>
    Private Shared Function AnswerFileDialog(ByVal typeIndex As Integer, ByVal fileName As String, ByVal okText As String, Optional ByVal beforeOk As Action = Nothing) As DialogDriver
        Return New DialogDriver(
            Sub(f As Form)
                Dim boxes As New List(Of ComboBox)
                ' The predicate never matches, so it does not stop the search; it only collects
                ' each ComboBox it is shown.
                FindControl(f, Function(c)
                                   If TypeOf c Is ComboBox Then boxes.Add(CType(c, ComboBox))
                                   Return False
                               End Function)
                ' The file type list is recognised by "(*." in its text, and the file name box by
                ' its empty text.
                boxes.Find(Function(c) c.Text.Contains("(*.")).SelectedIndex = typeIndex
                boxes.Find(Function(c) c.Text = "").Text = fileName
                If beforeOk IsNot Nothing Then beforeOk()
                FindButton(f, okText).PerformClick()
            End Sub)
    End Function

    <Fact>
    Public Sub Import_fits_the_picture_to_the_box_and_export_saves_it()
        Dim box As PictureBoxEx = NewBox()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pbx" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim changed As Image = Nothing
        AddHandler box.ImageChange, Sub(sender As Object, img As Image) changed = img
        Try
            ' The source image is 600 by 300, twice the box's width.
            RedImage(600, 300).Save(Path.Combine(dir, "in.bmp"), Imaging.ImageFormat.Bmp)
            Dim driver As DialogDriver = AnswerFileDialog(0, Path.Combine(dir, "in.bmp"), "Open")
            Menu(box).MenuItems(1).PerformClick()
            driver.Check()
            ' 600x300 in a 300x200 box: full width less the margins, height in proportion, centred.
            Assert.Equal(New Rectangle(2, 27, 296, 146), Shown(box).Bounds)
            Assert.Equal(PictureBoxSizeMode.StretchImage, Shown(box).SizeMode)
            ' ImageChange hands over the image the box now holds.
            Assert.Same(box.Image, changed)

            ' The type list's second entry is BMP.
            driver = AnswerFileDialog(1, Path.Combine(dir, "out.bmp"), "Save")
            Menu(box).MenuItems(2).PerformClick()
            driver.Check()
            Using saved As Image = Image.FromFile(Path.Combine(dir, "out.bmp"))
                Assert.Equal(Imaging.ImageFormat.Bmp.Guid, saved.RawFormat.Guid)
                ' Export writes the picture at its own 600 by 300 size and not at the fitted size.
                Assert.Equal(New Size(600, 300), saved.Size)
            End Using
        Finally
            box.FindForm().Close()
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Import_of_a_damaged_file_warns_and_keeps_the_picture()
        Dim box As PictureBoxEx = NewBox()
        Dim bad As String = Path.Combine(Path.GetTempPath(), "pbx" & Guid.NewGuid().ToString("N") & ".jpg")
        ' The .jpg file holds plain text, so it cannot be loaded as a picture.
        File.WriteAllText(bad, "not a picture")
        Dim warning As DialogDriver = Nothing
        Try
            box.Image = RedImage(60, 30)
            Dim picture As Image = box.Image
            ' The warning opens once the file dialog has been answered.
            Dim driver As DialogDriver = AnswerFileDialog(0, bad, "Open", Sub() warning = New DialogDriver(Sub(m) FindButton(m, "OK").PerformClick()))
            Menu(box).MenuItems(1).PerformClick()
            driver.Check()
            ' warning is set only if beforeOk ran, which shows the file dialog reached its OK.
            Assert.NotNull(warning)
            warning.Check()
            ' After the warning the box still holds the same image instance as before.
            Assert.Same(picture, box.Image)
        Finally
            box.FindForm().Close()
            File.Delete(bad)
        End Try
    End Sub

    <Fact>
    Public Sub A_portrait_picture_in_a_narrow_box_fits_its_width()
        Dim box As PictureBoxEx = NewBox()
        Try
            box.Size = New Size(100, 200)
            box.Image = RedImage(150, 200)
            ' A 150 by 200 picture is relatively wider than a 100 by 200 box, so its width limits
            ' it: 96 = 100 less 2 on each side.
            Assert.Equal(New Rectangle(2, 36, 96, 129), Shown(box).Bounds)
        Finally
            box.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub A_fitted_picture_is_fitted_again_when_the_box_is_resized()
        Dim box As PictureBoxEx = NewBox()
        Try
            box.Image = RedImage(600, 300)
            box.Size = New Size(400, 300)
            ' Resizing fits the same picture again: width 396 = 400 - 4, and top 52 = (300 - 196)
            ' / 2.
            Assert.Equal(New Rectangle(2, 52, 396, 196), Shown(box).Bounds)
        Finally
            box.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub A_picture_smaller_than_the_box_keeps_its_size_and_is_centred()
        Dim box As PictureBoxEx = NewBox()
        Try
            box.Image = RedImage(100, 50)
            ' A 100 by 50 picture is not scaled. It is centred at left (300 - 100) / 2 = 100 and
            ' top (200 - 50) / 2 = 75.
            Assert.Equal(New Rectangle(100, 75, 100, 50), Shown(box).Bounds)
        Finally
            box.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Copy_and_paste_carry_the_picture_through_the_clipboard()
        Dim source As PictureBoxEx = NewBox()
        Dim target As PictureBoxEx = NewBox()
        Try
            source.Image = RedImage(60, 30)
            ' Menu item 5 copies the picture to the clipboard.
            Menu(source).MenuItems(5).PerformClick()
            ' The menu offers paste only with a picture on the clipboard.
            OpenMenu(target)
            Assert.True(Menu(target).MenuItems(6).Enabled)
            Menu(target).MenuItems(6).PerformClick()
            Assert.Equal(New Size(60, 30), target.Image.Size)
            ' The pasted picture keeps its 60 by 30 size and its red pixels.
            Assert.Equal(Color.Red.ToArgb(), CType(target.Image, Bitmap).GetPixel(5, 5).ToArgb())

            ' With only text on the clipboard, reopening the menu disables paste.
            Clipboard.SetText("no picture")
            OpenMenu(target)
            Assert.False(Menu(target).MenuItems(6).Enabled)
        Finally
            source.FindForm().Close()
            target.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Out_of_edit_mode_the_menu_offers_no_import_scan_or_delete()
        Dim box As PictureBoxEx = NewBox()
        Try
            box.Image = RedImage(60, 30)
            box.EditMode = False
            OpenMenu(box)
            Dim items As Menu.MenuItemCollection = Menu(box).MenuItems
            ' Scan, import and delete are off, while export, print and copy stay on.
            Assert.False(items(0).Enabled Or items(1).Enabled Or items(7).Enabled)
            Assert.True(items(2).Enabled And items(3).Enabled And items(5).Enabled)
        Finally
            box.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Delete_asks_first_and_then_clears_the_picture()
        Dim box As PictureBoxEx = NewBox()
        Try
            box.Image = RedImage(60, 30)
            ' Delete first asks for confirmation. Answering No leaves the picture in place.
            Dim driver As New DialogDriver(Sub(f) FindButton(f, "No").PerformClick())
            Menu(box).MenuItems(7).PerformClick()
            driver.Check()
            Assert.NotNull(box.Image)

            driver = New DialogDriver(Sub(f) FindButton(f, "Yes").PerformClick())
            Menu(box).MenuItems(7).PerformClick()
            driver.Check()
            Assert.Null(box.Image)
            ' After deletion, export is already disabled, without the menu being reopened.
            Assert.False(Menu(box).MenuItems(2).Enabled)
        Finally
            box.FindForm().Close()
        End Try
    End Sub

    <Fact>
    Public Sub Print_sends_the_picture_to_the_PDF_printer()
        Dim box As PictureBoxEx = NewBox()
        ' These are the two folders where the PDF for this job may appear.
        Dim folders As String() = {Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF"), "/var/spool/cups-pdf/ANONYMOUS"}
        ' Starting one second early lets a PDF stamped within the same second still count.
        Dim started As DateTime = DateTime.Now.AddSeconds(-1)
        Try
            box.Image = RedImage(60, 30)
            Dim driver As New DialogDriver(Sub(f) FindButton(f, "OK").PerformClick())
            Menu(box).MenuItems(3).PerformClick()
            driver.Check()
            ' cups-pdf writes the PDF into the job owner's ~/PDF (or its anonymous folder).
            Dim pdf As String = Nothing
            ' The folders are polled up to 100 times, 200 ms apart, which is about 20 seconds in
            ' all.
            For i As Integer = 1 To 100
                For Each folder As String In folders
                    If Directory.Exists(folder) Then
                        For Each file As String In Directory.GetFiles(folder, "*.pdf")
                            If IO.File.GetLastWriteTime(file) >= started Then pdf = file
                        Next
                    End If
                Next
                If pdf IsNot Nothing Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Assert.NotNull(pdf)
            ' Every PDF file begins with the bytes "%PDF".
            Assert.StartsWith("%PDF", IO.File.ReadAllText(pdf).Substring(0, 4))
        Finally
            box.FindForm().Close()
        End Try
    End Sub
End Class
