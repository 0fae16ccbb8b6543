Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' The jobs of ReportDocument, driven as a host drives it: a DataTable and the report's properties,
''' then the pages printed through a PreviewPrintController, or the preview dialog under Xvfb.
''' </summary>
Public Class ReportDocumentJobTests
    <Fact>
    Public Sub Preview_draws_the_title_the_captions_every_row_and_the_page_numbers()
        ' With 50 staff at one row each, the report fills a first page and puts the rest on a
        ' second, as the loop below checks.
        Dim rd As ReportDocument = StaffReport(StaffTable(50))
        Dim pages As List(Of Page) = PreviewPages(rd)

        Assert.Equal(2, pages.Count)
        For p As Integer = 0 To 1
            ' The title, the five captions in the bold grid font and the page number must appear
            ' on both pages.
            Assert.True(pages(p).Has("员工金额表", rd.FontTitle), "title on page " & p + 1)
            For Each heading As String In {"Dept", "Team", "Name", "Amount", "Date"}
                Assert.True(pages(p).Has(heading, Bold(rd.FontGrid)), heading & " on page " & p + 1)
            Next
            ' Page p+1 of 2, e.g. 第1页/共2页 on the first page, drawn at 80% of the footer font.
            Assert.True(pages(p).Has("第" & p + 1 & "页/共2页", PageNumberFont(rd)), "page number " & p + 1)
        Next
        ' Every row once, in order: a full first page, the rest on the second.
        Dim lastPage As Integer = 0, lastY As Integer = 0
        ' Each staff name must match exactly once across both pages, and its (page, y) must come
        ' after the previous name's, so no row is lost, repeated or drawn out of table order.
        For i As Integer = 1 To 50
            Dim onPage As Integer = -1, y As Integer
            For p As Integer = 0 To 1
                Dim at As List(Of Point) = pages(p).Find(StaffName(i), rd.FontGrid)
                If at.Count > 0 Then
                    Assert.True(onPage < 0 AndAlso at.Count = 1, StaffName(i) & " drawn more than once")
                    onPage = p : y = at(0).Y
                End If
            Next
            Assert.True(onPage >= 0, StaffName(i) & " not drawn")
            ' Order is by page first, then by y within a page.
            Assert.True(onPage > lastPage OrElse (onPage = lastPage AndAlso y > lastY), StaffName(i) & " out of order")
            lastPage = onPage : lastY = y
        Next
        ' 525.00 is 员工50's amount, 50 × 10.5, with the two decimals that 金额.Dec=2 asks for.
        Assert.True(pages(1).Has("525.00", rd.FontGrid))

        ' The preview dialog: its caption tells the pages, and its toolbar ends in the four added
        ' buttons, a separator before the last.
        Dim pv As New Preview(rd)
        Dim tips As New List(Of String)
        pv.Run(Sub()
                   ' The caption starts with the report name and states both the page count and
                   ' the count of A4 portrait sheets.
                   Assert.StartsWith("员工报表--打印预览分为 2 页, 总共需要A4纵向打印纸 2 张", pv.Form.Text)
                   Dim bar As ToolBar = pv.Form.Controls.OfType(Of ToolBar)().Single()
                   tips.AddRange(bar.Buttons.Cast(Of ToolBarButton)().Select(Function(b) b.ToolTipText))
               End Sub)
        ' Skip(Count - 5) leaves the last five tips; the empty tip is the separator before 输出到文件.
        Assert.Equal({"页面设置", "项目设置", "过滤条件", "", "输出到文件"}, tips.Skip(tips.Count - 5))
        ' Dispose releases the dialog with the rest.
        rd.Dispose()
        ' Disposing the report has disposed the preview's form as well.
        Assert.True(pv.Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Totals_give_subtotals_page_totals_the_grand_total_and_the_capital_amount()
        Dim rd As ReportDocument = StaffReport(StaffTable(50))
        ' 金额 is summed, and sorting by 部门 then 组 keeps each group's rows together, so the sums can
        ' break at each level.
        rd.GridTotalFields = "金额"
        rd.GridSortFields = "部门,组"
        rd.GridSumFields = "部门,组"
        rd.GridIsPageTotal = True
        rd.GridChineseField = "金额"
        Dim pages As List(Of Page) = PreviewPages(rd)
        Dim f As Font = rd.FontGrid

        Assert.Equal(2, pages.Count)
        ' 组 level 小计, 部门 level 合计, one 页计 a page, and the 总计 of all at the end.
        Assert.Equal(4, CountText(pages, "小计", f))
        ' Two 部门 with two 组 each give four 小计, and each 部门 gives one 合计.
        Assert.Equal(2, CountText(pages, "合计", f))
        Assert.Equal({1, 1}, pages.Select(Function(p) p.Find("页计", f).Count))
        Assert.Equal({0, 1}, pages.Select(Function(p) p.Find("总计", f).Count))
        ' 财务部 (员工26-50) 一组 and 二组, then 销售部 (员工01-25) 一组 and 二组.
        For Each sum As String In {"4788.00", "5187.00", "9975.00", "1774.50", "1638.00", "3412.50"}
            ' 财务部 odd staff 27…49 add up to 456, × 10.5 = 4788.00; even 26…50 give 494 × 10.5 =
            ' 5187.00, together 9975.00. 销售部 odd 1…25 give 169 → 1774.50, even 2…24 give 156 →
            ' 1638.00, together 3412.50.
            Assert.True(CountText(pages, sum, f) = 1, sum)
        Next
        ' A page total sums the detail rows of its page: 财务部 and 员工01, 员工03 on the first.
        Assert.True(pages(0).Has("10017.00", f))
        Assert.True(pages(1).Has("3370.50", f))
        Dim total As Point = pages(1).Find("总计", f).Single()
        ' 13387.50 = 9975.00 + 3412.50, drawn on the 总计 row, so its y lies within 3 pixels of the
        ' label's.
        Assert.True(pages(1).Find("13387.50", f).Single().Y - total.Y < 3)
        Assert.True(total.Y > pages(1).Find("页计", f).Single().Y)
        ' The capital amount of the sum, under the grid of the last page.
        Dim capital As New Font(f.Name, f.Size * 1.2F, FontStyle.Bold, f.Unit)
        ' 壹万叁仟叁佰捌拾柒元伍角整 is 13387.5, the grand total, after the caption of the GridChineseField
        ' column; it is drawn bold at 1.2 times the grid font size.
        Dim words As Point = pages(1).Find("Amount合计大写: 壹万叁仟叁佰捌拾柒元伍角整", capital).Single()
        Assert.True(words.Y > total.Y)
        ' Only the last page carries the capital amount.
        Assert.False(pages(0).Has("Amount合计大写", capital))
    End Sub

    <Fact>
    Public Sub Filter_sort_group_collapse_page_break_and_row_to_column_shape_the_rows()
        Dim names As IEnumerable(Of Integer) = Enumerable.Range(1, 6)
        Dim rd As ReportDocument = StaffReport(StaffTable(6))
        Dim f As Font = rd.FontGrid
        ' With 6 staff, (6 + 1) \ 2 = 3, so 员工01–03 are 销售部 and only they pass the filter.
        rd.GridPrintWhere = "部门='销售部'"
        Dim page As Page = PreviewPages(rd).Single()
        Assert.Equal({True, True, True, False, False, False}, names.Select(Function(i) page.Has(StaffName(i), f)))

        rd = StaffReport(StaffTable(6))
        rd.GridSortFields = "金额 desc"
        page = PreviewPages(rd).Single()
        Dim ys As List(Of Integer) = names.Select(Function(i) page.Find(StaffName(i), f).Single().Y).ToList()
        ' Amounts rise with the staff number, so a descending sort puts 员工06 on top; the y values,
        ' listed by staff number, must therefore already be in descending order.
        Assert.Equal(ys.OrderByDescending(Function(y) y), ys)

        ' One row a 部门 and 组, holding the group's sum.
        rd = StaffReport(StaffTable(6))
        rd.GridTotalFields = "金额"
        rd.GridSortFields = "部门,组"
        ' The 6 staff merge into one row per 部门 and 组: 销售部 一组 (01, 03) 42.00 and 二组 (02) 21.00;
        ' 财务部 一组 (05) 52.50 and 二组 (04, 06) 105.00; 220.50 is the total of all. Each merged row
        ' shows one name, so four names appear.
        rd.GridStatisticsFields = "部门,组"
        page = PreviewPages(rd).Single()
        Assert.Equal(4, names.Count(Function(i) page.Has(StaffName(i), f)))
        For Each sum As String In {"52.50", "105.00", "42.00", "21.00", "220.50"}
            Assert.True(page.Has(sum, f), sum)
        Next
        ' These are single amounts of staff merged into a two-member group; single amounts such as
        ' 21.00 or 42.00 can't be checked, since a group sum equals them.
        Assert.False(page.Has("10.50", f) OrElse page.Has("31.50", f) OrElse page.Has("63.00", f))

        ' A page a 部门, named in the subtitle; the key column leaves the grid.
        rd = StaffReport(StaffTable(6))
        rd.GridSortFields = "部门"
        ' Sorting by 部门 puts 财务部 (员工04–06) on the first page and 销售部 on the second.
        rd.GridPaginationFields = "部门"
        Dim pages As List(Of Page) = PreviewPages(rd)
        Assert.Equal(2, pages.Count)
        Assert.True(pages(0).Has("Dept:财务部", rd.FontSubTitle) AndAlso pages(1).Has("Dept:销售部", rd.FontSubTitle))
        ' Once 部门 moves into the subtitle, the Dept caption is no longer drawn in the grid.
        Assert.False(pages(0).Has("Dept", Bold(f)))
        Assert.Equal({False, False, False, True, True, True}, names.Select(Function(i) pages(0).Has(StaffName(i), f)))
        Assert.Equal({True, True, True, False, False, False}, names.Select(Function(i) pages(1).Has(StaffName(i), f)))
        Assert.True(pages(1).Has("第2页/共2页", PageNumberFont(rd)))

        ' 组 turned into columns under Amount, in the order RowToColValues gives.
        rd = StaffReport(StaffTable(6))
        rd.GridTotalFields = "金额"
        rd.GridRowToColFields = "组,金额"
        ' RowToColValues gives 组's values in column order: 二组 first, then 一组.
        rd.RowToColValues = "组:二组,一组"
        page = PreviewPages(rd).Single()
        Assert.False(page.Has("Team", Bold(f)))
        ' The caption over the group is drawn once a column in it, so its edges come out darker.
        Assert.Equal(2, page.Find("Amount", Bold(f), 16).Count)
        Dim two As Point = page.Find("二组", Bold(f)).Single(), one As Point = page.Find("一组", Bold(f)).Single()
        ' 二组 stands left of 一组, as RowToColValues orders them; on the total row 二组's sum is (2 + 4
        ' + 6) × 10.5 = 126.00 and 一组's is (1 + 3 + 5) × 10.5 = 94.50.
        Assert.True(two.X < one.X AndAlso two.Y = one.Y)
        ' Their sums on the total row: 一组 员工01, 03, 05; 二组 员工02, 04, 06.
        Assert.True(page.Find("126.00", f).Single().X < page.Find("94.50", f).Single().X)
    End Sub

    <Fact>
    Public Sub Header_and_footer_take_values_from_PageParameterTable_and_HeaderFooterField()
        Dim rd As ReportDocument = StaffReport(StaffTable(6))
        Dim parameters As New DataTable()
        parameters.Columns.Add("ObjectCode")
        parameters.Columns.Add("ObjectName")
        parameters.Columns.Add("ObjectValue")
        ' The parameter row maps the code {=d} to 消防支队, and both the title and the header use that
        ' code.
        parameters.Rows.Add("{=d}", "单位", "消防支队")
        rd.PageParameterTable = parameters
        ' The field holds three parts separated by ChrW(24): the code 制表, its name 制表人 and its
        ' value. The footer mark [制表] is drawn as the name, a colon and the value.
        rd.HeaderFooterField = "制表" & ChrW(24) & "制表人" & ChrW(24) & "张三"
        rd.PageTitle = "{=d}员工表"
        rd.PageSubTitle = "十二月"
        rd.PageHeader = "{[\l0]单位:{=d}}"
        rd.PageFooter = "{[\l0][制表]}"
        Dim page As Page = PreviewPages(rd).Single()

        Assert.True(page.Has("消防支队员工表", rd.FontTitle))
        Assert.True(page.Has("十二月", rd.FontSubTitle))
        Dim header As Point = page.Find("单位:消防支队", rd.FontHeader).Single()
        Dim footer As Point = page.Find("制表人: 张三", rd.FontFooter).Single()
        ' The header lies above the grid captions, and the footer lies below the last row.
        Assert.True(header.Y < page.Find("Dept", Bold(rd.FontGrid)).Single().Y)
        Assert.True(footer.Y > page.Find(StaffName(6), rd.FontGrid).Single().Y)
        ' The host's texts keep their marks.
        Assert.Equal("{[\l0][制表]}", rd.PageFooter)
        ' Rendering leaves the host's properties as set, marks and all.
        Assert.Equal("{=d}员工表", rd.PageTitle)
    End Sub

    <Fact>
    Public Sub Copies_follow_one_another_and_labels_share_a_sheet()
        Dim rd As ReportDocument = StaffReport(StaffTable(30))
        ' Two copy names: each copy is the whole report, with its name in brackets after the
        ' title.
        rd.PageName = "客户联,财务联"
        rd.PaperCols = 2
        rd.PaperRows = 2
        Dim sheets As List(Of Page) = PreviewPages(rd)
        Dim f As Font = rd.FontGrid

        ' Three pages a copy, four labels a sheet: the second copy starts in the last label.
        Assert.Equal(2, sheets.Count)
        ' 30 rows make three pages per copy, six in all; at four labels a sheet (2 × 2) the first
        ' sheet takes three 客户联 pages and the first 财务联 page, and the second sheet takes the other
        ' two 财务联 pages.
        Assert.Equal({3, 0}, sheets.Select(Function(s) s.Find("员工金额表(客户联)", rd.FontTitle).Count))
        Assert.Equal({1, 2}, sheets.Select(Function(s) s.Find("员工金额表(财务联)", rd.FontTitle).Count))
        ' Numbering restarts in each copy, so 第1页/共3页 appears twice.
        Assert.Equal(2, CountText(sheets, "第1页/共3页", PageNumberFont(rd)))
        For i As Integer = 1 To 30
            ' Each staff appears once per copy, so twice in all.
            Assert.True(CountText(sheets, StaffName(i), f) = 2, StaffName(i))
        Next
        ' Labels side by side and one above the other.
        Dim titles As List(Of Point) = sheets(0).Find("员工金额表(客户联)", rd.FontTitle)
        ' Find lists matches row by row from the top, so titles(0) and titles(1) are the upper
        ' pair, over a third of the sheet width apart, and titles(2) lies more than a third of the
        ' height lower.
        Assert.True(titles(0).Y = titles(1).Y AndAlso titles(1).X > titles(0).X + sheets(0).Width \ 3)
        Assert.True(titles(2).Y > titles(0).Y + sheets(0).Height \ 3)
    End Sub

    <Fact>
    Public Sub Print_sends_the_report_to_the_PDF_printer()
        Dim rd As ReportDocument = StaffReport(StaffTable(50))
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        ' One second before the start, so a file stamped within the starting second still counts
        ' as new.
        Dim started As Date = Date.Now.AddSeconds(-1)
        ' Printing must raise no message box.
        Assert.Empty(MessagesDuring(AddressOf rd.Print))

        ' cups-pdf writes the PDF into the job owner's ~/PDF: a new one of the report's two pages
        ' (pdfinfo, of poppler-utils, comes with CUPS).
        Dim pdf As String = Nothing
        ' Polls up to 100 times at 200 ms, about 20 seconds; older PDFs and those whose pdfinfo
        ' doesn't report two pages are passed over.
        For i As Integer = 1 To 100
            If Directory.Exists(folder) Then pdf = Directory.GetFiles(folder, "*.pdf").FirstOrDefault(Function(file) IO.File.GetLastWriteTime(file) >= started AndAlso Text.RegularExpressions.Regex.IsMatch(PdfInfo(file), "Pages:\s+2\n"))
            If pdf IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.NotNull(pdf)
        ' A PDF file begins with %PDF.
        Assert.StartsWith("%PDF", IO.File.ReadAllText(pdf).Substring(0, 4))
    End Sub

    Private Shared Function PdfInfo(ByVal file As String) As String
        ' The path is quoted so that a path with spaces stays one argument; without the shell,
        ' standard output can be redirected and read.
        Using info As Process = Process.Start(New ProcessStartInfo("pdfinfo", """" & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' Output is read to the end before WaitForExit, so a full pipe can't hold up pdfinfo
            ' while the test waits on it.
            Dim text As String = info.StandardOutput.ReadToEnd()
            info.WaitForExit()
            Return text
        End Using
    End Function

    <Fact>
    Public Sub Output_to_file_writes_htm_xml_a_jpg_a_sheet_and_the_htm_of_an_eml()
        ' A new folder on each run, so that files from an earlier run can't satisfy the checks; it
        ' is deleted at the end.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "report-out-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim rd As ReportDocument = StaffReport(StaffTable(50))
        rd.PageHeader = "{[\l0]单位:食堂}"
        Dim pv As New Preview(rd)
        pv.Run(Sub()
                   ' The extension of each name picks the kind of output.
                   For Each name As String In {"report.htm", "report.xml", "sheet.jpg", "mail.eml"}
                       Dim mailTo As Answer = Nothing
                       Dim save As New Answer(Sub(dialog)
                                                  ' The file name sits in the dialog's only editable
                                                  ' combo box; the proposed name ends in an underscore
                                                  ' and the ReportName.
                                                  Dim box As ComboBox = dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                                  Assert.EndsWith("_员工报表", box.Text)
                                                  box.Text = Path.Combine(folder, name)
                                                  ' The address asked for after an .eml is not given: no mail link.
                                                  If name.EndsWith(".eml") Then mailTo = New Answer(Sub(ask) ask.Close())
                                                  dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Save").PerformClick()
                                              End Sub)
                       ' The press opens the save dialog handled above, once per file name.
                       PressButton(pv.Form, "输出到文件")
                       save.Check()
                       If mailTo IsNot Nothing Then mailTo.Check()
                   Next
               End Sub)

        Dim html As String = File.ReadAllText(Path.Combine(folder, "report.htm"))
        Assert.Contains("<center>员工金额表<br></center>", html)
        Assert.Contains("单位:食堂<br>", html)
        Assert.Contains("<td>Dept</td><td>Team</td><td>Name</td><td>Amount</td><td>Date</td>", html)
        ' In the HTML the amount has one decimal, 525.0, not the two of 金额.Dec=2 that the grid
        ' shows.
        Assert.Contains("<td>财务部</td><td>二组</td><td>员工50</td><td>525.0</td><td>2026/12/15</td>", html)
        Assert.Equal(50, Enumerable.Range(1, 50).Count(Function(i) html.Contains("<td>" & StaffName(i) & "</td>")))
        ' Writing mail.eml also wrote mail.htm, identical to report.htm.
        Assert.Equal(html, File.ReadAllText(Path.Combine(folder, "mail.htm")))

        Dim data As New DataSet()
        data.ReadXml(Path.Combine(folder, "report.xml"))
        ' The XML holds the header table and then the content table; the header text is in row 1
        ' of the header table.
        Assert.Equal({"报表页头", "报表内容"}, data.Tables.Cast(Of DataTable)().Select(Function(t) t.TableName))
        Assert.Equal("单位:食堂", data.Tables("报表页头").Rows(1)(0))
        Dim rows As DataTable = data.Tables("报表内容")
        Assert.Equal(50, rows.Rows.Count)
        ' Amounts appear unformatted, 10.5 for 员工01.
        Assert.Equal({StaffName(1), "10.5"}, {rows.Rows(0)("Name"), rows.Rows(0)("Amount")})

        ' One image a sheet: the part inside the margins.
        Assert.Equal({"sheet_第1张.jpg", "sheet_第2张.jpg"}, Directory.GetFiles(folder, "sheet*").Select(Function(file) Path.GetFileName(file)).OrderBy(Function(n) n))
        ' Two sheets give two images, each named after its sheet.
        Using first As New Bitmap(Path.Combine(folder, "sheet_第1张.jpg")), second As New Bitmap(Path.Combine(folder, "sheet_第2张.jpg"))
            Dim paper As PaperSize = rd.DefaultPageSettings.PaperSize
            Assert.Equal(New Size(paper.Width - 10 - 55 + 6, paper.Height - 30 - 130 + 6), first.Size)
            Dim sheets As Page() = {New Page(first), New Page(second)}
            Assert.True(sheets(0).Has("员工金额表", rd.FontTitle) AndAlso sheets(1).Has("员工金额表", rd.FontTitle))
            ' 员工01 is only on the first image and 员工50 only on the second.
            Assert.Equal({True, False}, sheets.Select(Function(s) s.Has(StaffName(1), rd.FontGrid)))
            Assert.Equal({False, True}, sheets.Select(Function(s) s.Has(StaffName(50), rd.FontGrid)))
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SaveProperty_then_RestoreProperty_on_a_new_report_gives_the_same_report()
        Dim table As DataTable = StaffTable(40)
        Dim rd As ReportDocument = StaffReport(table)
        rd.PageSubTitle = "十二月"
        rd.PageHeader = "{[\l0]单位:食堂}"
        rd.PageFooter = "{[\l0]制表:张三}"
        rd.GridPrintWhere = "金额 > 20"
        rd.GridTotalFields = "金额"
        rd.GridSortFields = "部门,组"
        rd.GridSumFields = "部门"
        rd.GridChineseField = "金额"
        rd.GridIsPageTotal = True
        ' Text, filter, totals, spacing, font, orientation and margins are all set, so the saved
        ' string must carry many kinds of setting.
        rd.PaperRowsSpace = 50
        rd.FontGrid = New Font("宋体", 10.5F)
        rd.DefaultPageSettings.Landscape = True
        rd.DefaultPageSettings.Margins = New Margins(40, 40, 50, 60)
        Dim before As List(Of Page) = PreviewPages(rd)
        Dim saved As String = rd.SaveProperty()

        Dim restored As New ReportDocument(table)
        ' A fresh report on the same table takes the saved string.
        restored.RestoreProperty(saved)
        Dim after As List(Of Page) = PreviewPages(restored)
        ' Saving again gives the same string, and the pages below must match the first report's
        ' pages byte for byte.
        Assert.Equal(saved, restored.SaveProperty())
        Assert.Equal(before.Count, after.Count)
        For i As Integer = 0 To before.Count - 1
            Assert.True(before(i).Gray.Cast(Of Byte)().SequenceEqual(after(i).Gray.Cast(Of Byte)()), "page " & i + 1 & " differs")
        Next
        Assert.True(after(0).Has("单位:食堂", restored.FontHeader))
    End Sub

    <Fact>
    Public Sub GetReportTable_gives_the_rows_under_their_captions_however_often_it_is_asked()
        Dim rd As ReportDocument = StaffReport(StaffTable(6))
        rd.GridTotalFields = "金额"
        ' Sorting by 部门 alone keeps table order within a 部门, hence 04, 05, 06 with 组 alternating;
        ' 财务部 sorts before 销售部.
        rd.GridSortFields = "部门"
        rd.GridSumFields = "部门"
        ' A 小计 follows each 部门: 157.5 = (4 + 5 + 6) × 10.5 and 63.0 = (1 + 2 + 3) × 10.5; the 合计
        ' 220.5 is their sum.
        Dim expected As String() = {"财务部|二组|员工04|42.0", "财务部|一组|员工05|52.5", "财务部|二组|员工06|63.0", "小计|||157.5",
                                    "销售部|一组|员工01|10.5", "销售部|二组|员工02|21.0", "销售部|一组|员工03|31.5", "小计|||63.0", "合计|||220.5"}
        ' Each row becomes its first three cells plus the amount at one decimal, joined by |.
        Dim rows As Func(Of DataTable, String()) = Function(t) t.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Take(3)) & "|" & CDec(r(3)).ToString("0.0")).ToArray()

        Dim table As DataTable = rd.GetReportTable()
        ' The columns take their captions from GridSelectStyle, not the field names.
        Assert.Equal({"Dept", "Team", "Name", "Amount", "Date"}, table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal(expected, rows(table))
        ' The Date cell keeps a Date value.
        Assert.Equal(New Date(2026, 12, 15), table.Rows(0)("Date"))
        ' Again, after the preview and after a change of the layout only: the same rows.
        PreviewPages(rd)
        ' Neither a preview nor a change of title alters the table; a change of filter does.
        Assert.Equal(expected, rows(rd.GetReportTable()))
        rd.PageTitle = "另一个标题"
        Assert.Equal(expected, rows(rd.GetReportTable()))
        ' A change of the data: its rows, with their totals.
        rd.GridPrintWhere = "部门='销售部'"
        ' Only the three 销售部 rows and their 小计 remain, and the 合计 becomes 63.0.
        Assert.Equal(expected.Skip(4).Take(4).Concat({"合计|||63.0"}), rows(rd.GetReportTable()))
    End Sub

    <Fact>
    Public Sub An_extra_footer_line_stands_under_a_two_line_footer_from_the_first_rendering_on()
        Dim rd As ReportDocument = StaffReport(StaffTable(50))
        ' \n starts the second footer part on a new line, so the footer takes two lines;
        ' SetPageFooterString adds another line under them in its own font.
        rd.PageFooter = "{[\l0]制表人: 张三}{[\n\l0]打印日期: 2026/12/15}"
        rd.SetPageFooterString = "食堂就餐提醒系统"
        rd.SetPageFooterFont = New Font("宋体", 9)
        Dim first As List(Of Page) = PreviewPages(rd)
        ' Rendered twice: the first rendering must already make room for the extra line.
        Dim second As List(Of Page) = PreviewPages(rd)

        ' No rule drawn through a footer line: each is found whole.
        Assert.True(first(0).Has("制表人: 张三", rd.FontFooter) AndAlso first(0).Has("打印日期: 2026/12/15", rd.FontFooter))
        ' The first rendering is laid out as the second.
        Assert.Equal(second.Count, first.Count)
        ' The pages are compared byte for byte.
        For i As Integer = 0 To first.Count - 1
            Assert.True(first(i).Gray.Cast(Of Byte)().SequenceEqual(second(i).Gray.Cast(Of Byte)()), "page " & i + 1 & " differs")
        Next
    End Sub
End Class
