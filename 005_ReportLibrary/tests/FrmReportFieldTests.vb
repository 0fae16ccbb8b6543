Imports KHCSharpLibrary.Combos

''' <summary>
''' 项目设置: FrmReportField opened from the preview's toolbar lists the report's header and footer
''' items, fields and row-to-column values; OK applies them to the report and the preview is drawn
''' anew.
''' </summary>
Public Class FrmReportFieldTests
    ''' <summary>
    ''' Name of the dialog's TabControl. The tests use its pages by index: 0 header and footer
    ''' items, 1 fields, 2 the total, sort, group and row-to-column pickers, 3 the title box, 4 the
    ''' row-to-column values.
    ''' </summary>
    Private Const Tabs As String = "TabSelect"

    Private Shared Function Grid(ByVal dlg As Form, ByVal name As String) As DataGrid
        Return Ctl(Of DataGrid)(dlg, name)
    End Function

    ''' <summary>
    ''' The row of the field grid that shows the field code.
    ''' </summary>
    Private Shared Function FieldRow(ByVal dlg As Form, ByVal code As String) As Integer
        ' Array.IndexOf compares each listed field code with Equals and gives -1 when the code is
        ' not in the grid; callers pass the result straight on as a row index.
        Return Array.IndexOf(Column(Grid(dlg, "grdField"), "FieldCode"), code)
    End Function

    ''' <summary>
    ''' The headings of the columns the preview prints (GetReportTable names each by its caption).
    ''' </summary>
    Private Shared Function Headings(ByVal t As DataTable) As String()
        ' The names come back in the table's column order, so an Assert.Equal on them checks the
        ' printed order as well as which columns are there.
        Return t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray()
    End Function

    ''' <summary>
    ''' Runs the dialog twice on one preview. The first run is a Cancel, which must leave the report
    ''' and the drawing as they were. The second is an OK after edits on the header, field and title
    ''' tabs, and the report's properties and the redrawn first page are then checked against those
    ''' edits.
    ''' </summary>
    <Fact>
    Public Sub Print_items_from_the_toolbar_fields_captions_alignment_order_rows_duplicate_check_header_and_footer_OK_applies_Cancel_nothing()
        Dim rd As ReportDocument = NewReport()
        ' HeaderFooterField is a flat list split by ChrW(24) and read three at a time as code,
        ' caption and value. The grid shows the caption in brackets and "caption: value" as
        ' content, while the stored page header and footer keep the code, as [date] and [user]
        ' show after OK.
        rd.HeaderFooterField = String.Join(ChrW(24), {"date", "打印日期", "2026/12/15", "user", "制表人", "张三"})
        ' One header item that names the date code, so the header grid opens with exactly one row.
        rd.PageHeader = "{[\v30][date]}"
        Dim p As New Preview(rd)
        Dim texts As New List(Of String)
        ' Kept to prove afterwards that Cancel left GridSelectStyle as it was.
        Dim style As String = rd.GridSelectStyle
        ' Set inside the dialog and read after it closes, when the footer string and the drawn
        ' footer text are checked against it.
        Dim headerFont As String = Nothing
        p.Run(Sub()
                  Assert.False(p.Press("项目设置",
                      Sub(dlg)
                          ' A caption edit that Cancel must throw away; the equality on
                          ' GridSelectStyle after the dialog fails if grid edits reach the report
                          ' before OK.
                          Cell(Grid(dlg, "grdField"), 3, "FieldNameAs") = "餐费"
                          Click(dlg, "CmdCancel")
                      End Sub, 1), "Cancel drew the preview anew")
                  Assert.Equal(style, rd.GridSelectStyle)

                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          ' Header and footer items: the report's one item is listed; two are added,
                          ' the first filled in with the report's next own item; the last moved up
                          ' and deleted; 制表人 moved to the footer; 打印日期 given a font by its …
                          ' button.
                          Dim items As DataGrid = Grid(dlg, "grdHeader")
                          Assert.Equal(0, Ctl(Of TabControl)(dlg, Tabs).SelectedIndex)
                          Assert.Equal({"[打印日期]"}, Column(items, "HeaderExpressions"))
                          ' After the first add, both items of HeaderFooterField are in use. The
                          ' second add therefore has nothing left and falls back to the free
                          ' [+附加项] entry with empty content.
                          Click(dlg, "cmdAdd")
                          Click(dlg, "cmdAdd")
                          Assert.Equal({"[打印日期]", "[制表人]", "[+附加项]"}, Column(items, "HeaderExpressions"))
                          Assert.Equal({"打印日期: 2026/12/15", "制表人: 张三", ""}, Column(items, "HeaderContent"))
                          items.CurrentRowIndex = 2
                          ' Moving row 2 up leaves the cursor on the moved row, so the CmdDel that
                          ' follows removes [+附加项], not [制表人]. The two-row list asserted after the
                          ' re-sort bears this out.
                          Click(dlg, "cmdUp")
                          Assert.Equal({"[打印日期]", "[+附加项]", "[制表人]"}, Column(items, "HeaderExpressions"))
                          Click(dlg, "CmdDel")
                          ' Row 1 is [制表人] at this point, so it is the item sent to the footer.
                          Cell(items, 1, "HeaderPlace") = "页脚"
                          ' The font column made current: the place is kept, and the footer comes first.
                          items.CurrentCell = New DataGridCell(0, items.TableStyles(0).GridColumnStyles.IndexOf(items.TableStyles(0).GridColumnStyles("HeaderFont")))
                          ' After the re-sort, row 0 is [制表人], so the font picked next is written
                          ' on the footer item. The stored footer carries that font, and the
                          ' stored header stays without one.
                          Assert.Equal({"页脚", "页头"}, Column(items, "HeaderPlace"))
                          Assert.Equal({"[制表人]", "[打印日期]"}, Column(items, "HeaderExpressions"))
                          ' The font answer is prepared before the … button is pressed and checked
                          ' once the click returns; the font text then read from row 0 has to end
                          ' in ",14".
                          Dim fonts As Answer = FontAnswer("14")
                          ' The … button is a child control of the grid itself; Single throws
                          ' unless exactly one such button is there.
                          items.Controls.OfType(Of Button)().Single(Function(b) b.Text = "…").PerformClick()
                          fonts.Check()
                          headerFont = CStr(Cell(items, 0, "HeaderFont"))

                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 1
                          ' Lets the tab switch be handled before the field grid is read.
                          Application.DoEvents()
                          Dim fields As DataGrid = Grid(dlg, "grdField")
                          ' The starting field list has six fields. 备注 is not ticked for printing,
                          ' the two number fields are right-aligned, and 金额 has two decimals.
                          Assert.Equal({"部门", "姓名", "份数", "金额", "日期", "备注"}, Column(fields, "FieldCode"))
                          Assert.Equal({"True", "True", "True", "True", "True", "False"}, Column(fields, "FieldCheck"))
                          Assert.Equal({"左对齐", "左对齐", "右对齐", "右对齐", "左对齐", "左对齐"}, Column(fields, "FieldAlign"))
                          Assert.Equal("2", Cell(fields, 3, "FieldDec").ToString())
                          ' The duplicate check, by its button and on OK.
                          Cell(fields, 2, "FieldNameAs") = "姓名"
                          ' Row 2 now carries the caption 姓名, which clashes with row 1. Both
                          ' cmdCheck and OK report the clash, and the dialog staying visible shows
                          ' that OK refused to close.
                          Answered(texts, Sub() Click(dlg, "cmdCheck"))
                          Answered(texts, Sub() Click(dlg, "CmdOk"))
                          Assert.True(dlg.Visible)
                          ' Restoring the caption makes the next check report no clash; that is
                          ' the third message collected.
                          Cell(fields, 2, "FieldNameAs") = "份数"
                          Answered(texts, Sub() Click(dlg, "cmdCheck"))
                          ' Print fields, a caption, an alignment.
                          Cell(fields, 4, "FieldCheck") = False
                          ' With 日期 unticked, it is left out of GridPrintFields, as 备注 already
                          ' was.
                          Cell(fields, 3, "FieldNameAs") = "餐费"
                          Cell(fields, 1, "FieldAlign") = "居中"
                          ' 金额 up one, 部门 down one.
                          fields.CurrentRowIndex = 3
                          ' Trace from 部门,姓名,份数,金额: row 3 up gives 部门,姓名,金额,份数, and then row 0
                          ' down gives 姓名,部门,金额,份数.
                          Click(dlg, "cmdUp")
                          fields.CurrentRowIndex = 0
                          Click(dlg, "cmdDown")
                          Assert.Equal({"姓名", "部门", "金额", "份数", "日期", "备注"}, Column(fields, "FieldCode"))
                          ' A row added and deleted.
                          Click(dlg, "cmdAdd")
                          Assert.Equal(7, Column(fields, "FieldCode").Length)
                          ' The added row holds the cursor, so CmdDel removes it and the six
                          ' fields come back unchanged.
                          Click(dlg, "CmdDel")
                          Assert.Equal({"姓名", "部门", "金额", "份数", "日期", "备注"}, Column(fields, "FieldCode"))

                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 3
                          Ctl(Of TextBox)(dlg, "txtTitle").Text = "十二月用餐"
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' One message per press, in order: cmdCheck and OK on the clash, then cmdCheck
                  ' after the clash was undone.
                  Assert.Equal({"在需要打印的项目内，别名(姓名)重复，不能保存！！！", "在需要打印的项目内，别名(姓名)重复，不能保存！！！", "检验完毕，在需要打印的项目内，别名没有重复. "}, texts)
                  Assert.EndsWith(",14", headerFont)
                  ' Only ticked fields are stored, in the order the grid had them.
                  Assert.Equal("姓名,部门,金额,份数", rd.GridPrintFields)
                  ' The commas around each entry make the match hit a whole entry of the
                  ' comma-separated style: code first, then the caption or option.
                  Assert.Contains(",金额=餐费,", rd.GridSelectStyle)
                  Assert.Contains(",姓名.Align=居中,", rd.GridSelectStyle)
                  Assert.Equal("{[\v30][date]}", rd.PageHeader)
                  ' The footer item gets the picked font inside its option block, after \t, and
                  ' keeps the code [user] rather than the caption shown in the grid.
                  Assert.Equal("{[\v30\t" & headerFont & "][user]}", rd.PageFooter)
                  Assert.Equal("十二月用餐", rd.PageTitle)
                  ' The redrawn preview: its table and its page.
                  Assert.Equal({"姓名", "部门", "餐费", "份数"}, Headings(rd.GetReportTable()))
                  ' The report table before this names 金额 by its new caption 餐费. The page drawn
                  ' from it is checked for the title font, the bold heading font and both header
                  ' and footer fonts.
                  Dim page As New Page(CType(p.Pages()(0).Image, Bitmap))
                  Assert.True(page.Has("十二月用餐", rd.FontTitle))
                  Assert.True(page.Has("餐费", Bold(rd.FontGrid)))
                  ' Headings are drawn in a bold grid font; 日期, no longer printed, must not appear
                  ' as one.
                  Assert.False(page.Has("日期", Bold(rd.FontGrid)))
                  Assert.True(page.Has("打印日期: 2026/12/15", rd.FontHeader))
                  ' The footer text is looked for in the font parsed back from the stored font
                  ' string.
                  Assert.True(page.Has("制表人: 张三", KHPublicLibrary.PublicString.KhStringToFont(headerFont, "")))
              End Sub)
    End Sub
    ''' <summary>
    ''' Three dialog sessions on one preview. The first sets totals, sort and groups. The second
    ''' sets row to column with the groups cleared. The third reorders the row-to-column values.
    ''' </summary>
    <Fact>
    Public Sub Totals_sort_groups_and_row_to_column_from_the_toolbar_reach_the_report_and_its_preview()
        Dim rd As ReportDocument = NewReport()
        Dim p As New Preview(rd)
        p.Run(Sub()
                  ' The pickers list the fields by caption and take ticks.
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 2
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridTotalFields"), "份数", "金额")
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridSortFields"), "部门")
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridSumFields"), "部门")
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' Each property keeps its picks comma-separated, in the order they were ticked.
                  Assert.Equal({"份数,金额", "部门", "部门"}, {rd.GridTotalFields, rd.GridSortFields, rd.GridSumFields})
                  Dim t As DataTable = rd.GetReportTable()
                  ' Eight rows a department, sorted, each followed by its subtotal; the total last.
                  Dim depts As String() = t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("部门"))).ToArray()
                  ' With 部门 as both sort and group field, three departments of eight rows each
                  ' give 3 × (8 + 1 subtotal) + 1 total = 28 rows. The subtotals sit at indexes 8,
                  ' 17 and 26, and the grand total at 27.
                  Assert.Equal({"后勤部", "小计", "财务部", "小计", "销售部", "小计", "合计"}, {depts(7), depts(8), depts(16), depts(17), depts(25), depts(26), depts(27)})
                  Assert.Equal(28, depts.Length)
                  ' The three subtotals of 金额 add up to the grand total: 180 + 172 + 164 = 516.
                  Assert.Equal({180D, 172D, 164D, 516D}, {8, 17, 26, 27}.Select(Function(i) CDec(t.Rows(i)("金额"))))
                  Dim page As New Page(CType(p.Pages()(0).Image, Bitmap))
                  ' Subtotal rows are drawn in the plain grid font, not in the bold heading font.
                  Assert.True(page.Has("小计", rd.FontGrid))

                  ' Row to column: 份数 spread over a column per 部门; groups dropped.
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 2
                          ' Reopened, the dialog still shows the totals stored by the previous OK.
                          Assert.Equal("份数,金额", Ctl(Of CheckCombo)(dlg, "chcGridTotalFields").Value)
                          Ctl(Of CheckCombo)(dlg, "chcGridSumFields").Value = ""
                          ' 部门 is the key whose values become columns, and 份数 is the value spread
                          ' over them.
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridRowToColFields"), "部门", "份数")
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal({"部门,份数", ""}, {rd.GridRowToColFields, rd.GridSumFields})
                  ' 部门 leaves the headings, and each of its values adds a column named by the
                  ' value field followed by the key value, such as 份数后勤部; 份数 itself stays.
                  Assert.Equal({"姓名", "份数后勤部", "份数财务部", "份数销售部", "份数", "金额", "日期"}, Headings(rd.GetReportTable()))

                  ' Opened again, it lists the values found in the data, in their order; one moved up.
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 4
                          Application.DoEvents()
                          Dim values As DataGrid = Grid(dlg, "grdRowToCol")
                          ' The values are listed in the order they appear in the data, which
                          ' differs from the column order seen just before, and each is marked 新增.
                          Assert.Equal({"销售部", "财务部", "后勤部"}, Column(values, "RowToColValue"))
                          Assert.Equal({"新增", "新增", "新增"}, Column(values, "RowToColState"))
                          values.CurrentRowIndex = 2
                          Click(dlg, "cmdUp")
                          ' Moving row 2 up swaps 后勤部 with 财务部.
                          Assert.Equal({"销售部", "后勤部", "财务部"}, Column(values, "RowToColValue"))
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' Stored as the key, a colon, and the values in grid order; the next report
                  ' table builds its columns in that order.
                  Assert.Equal("部门:销售部,后勤部,财务部", rd.RowToColValues)
                  Assert.Equal({"姓名", "份数销售部", "份数后勤部", "份数财务部", "份数", "金额", "日期"}, Headings(rd.GetReportTable()))
              End Sub)
    End Sub

    ''' <summary>
    ''' Deleting 日期 from the field grid drops it from the report; 备注 was never printed, so four
    ''' fields remain.
    ''' </summary>
    <Fact>
    Public Sub A_field_of_the_table_deleted_goes_and_OK_redraws_the_preview_without_it()
        Dim rd As ReportDocument = NewReport()
        Dim p As New Preview(rd)
        p.Run(Sub()
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Dim fields As DataGrid = Grid(dlg, "grdField")
                          ' ClickCell makes the 日期 row current so that CmdDel removes it; FieldRow
                          ' finds the row by code rather than by a fixed index.
                          ClickCell(fields, FieldRow(dlg, "日期"), "FieldNameAs")
                          Click(dlg, "CmdDel")
                          Assert.Equal({"部门", "姓名", "份数", "金额", "备注"}, Column(fields, "FieldCode"))
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal("部门,姓名,份数,金额", rd.GridPrintFields)
                  Assert.Equal({"部门", "姓名", "份数", "金额"}, Headings(rd.GetReportTable()))
                  Dim page As New Page(CType(p.Pages()(0).Image, Bitmap))
                  Assert.True(page.Has("金额", Bold(rd.FontGrid)))
                  Assert.False(page.Has("日期", Bold(rd.FontGrid)))
              End Sub)
    End Sub

    ''' <summary>
    ''' With no header items to begin with, each add moves the cursor to the new row. A click on row
    ''' 0 must move the cursor back, so that CmdDel deletes the clicked row and not the last one
    ''' added.
    ''' </summary>
    <Fact>
    Public Sub Two_header_items_added_to_none_the_cursor_on_the_second_the_first_clicked_and_deleted()
        Dim rd As ReportDocument = NewReport()
        Dim p As New Preview(rd)
        p.Run(Sub()
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 0
                          Application.DoEvents()
                          Dim items As DataGrid = Grid(dlg, "grdHeader")
                          Click(dlg, "cmdAdd")
                          Cell(items, 0, "HeaderContent") = "单位:食堂"
                          Click(dlg, "cmdAdd")
                          Cell(items, 1, "HeaderContent") = "删除我"
                          Assert.Equal(1, items.CurrentRowIndex)
                          ClickCell(items, 0, "HeaderContent")
                          Assert.Equal(0, items.CurrentRowIndex)
                          Click(dlg, "CmdDel")
                          Assert.Equal({"删除我"}, Column(items, "HeaderContent"))
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' Free content without brackets is written as plain text inside an item with a
                  ' [\v30] option block.
                  Assert.Equal("{[\v30]删除我}", rd.PageHeader)
                  Dim page As New Page(CType(p.Pages()(0).Image, Bitmap))
                  Assert.True(page.Has("删除我", rd.FontHeader))
              End Sub)
    End Sub

    ''' <summary>
    ''' A key picked without a value field is stored on its own, and reopening the dialog neither
    ''' fails nor lists any values.
    ''' </summary>
    <Fact>
    Public Sub A_row_to_column_field_picked_alone_is_kept_and_the_dialog_opens_again()
        Dim rd As ReportDocument = NewReport()
        Dim p As New Preview(rd)
        p.Run(Sub()
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 2
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridTotalFields"), "份数")
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridRowToColFields"), "部门")
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal("部门", rd.GridRowToColFields)
                  ' Opened again: the key without its value field lists no values.
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 4
                          Application.DoEvents()
                          ' Assert.Empty on the column means the values grid has no rows at all.
                          Assert.Empty(Column(Grid(dlg, "grdRowToCol"), "RowToColValue"))
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
              End Sub)
    End Sub

    ''' <summary>
    ''' The values are listed on tab 4 in the same session, straight after the picks on tab 2, with
    ''' no OK in between.
    ''' </summary>
    <Fact>
    Public Sub Row_to_column_values_listed_anew_a_click_selects_the_row_deleted()
        Dim rd As ReportDocument = NewReport()
        Dim p As New Preview(rd)
        p.Run(Sub()
                  Assert.True(p.Press("项目设置",
                      Sub(dlg)
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 2
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridTotalFields"), "份数")
                          Pick(Ctl(Of CheckCombo)(dlg, "chcGridRowToColFields"), "部门", "份数")
                          Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 4
                          Application.DoEvents()
                          Dim values As DataGrid = Grid(dlg, "grdRowToCol")
                          Assert.Equal({"销售部", "财务部", "后勤部"}, Column(values, "RowToColValue"))
                          ' ClickCell makes row 1 current, so CmdDel removes 财务部.
                          ClickCell(values, 1, "RowToColValue")
                          Assert.Equal(1, values.CurrentRowIndex)
                          Click(dlg, "CmdDel")
                          Assert.Equal({"销售部", "后勤部"}, Column(values, "RowToColValue"))
                          ' The row now last, moved down, stays last.
                          Click(dlg, "cmdDown")
                          Assert.Equal({"销售部", "后勤部"}, Column(values, "RowToColValue"))
                          Click(dlg, "CmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' Only the two values left in the grid are stored.
                  Assert.Equal("部门:销售部,后勤部", rd.RowToColValues)
              End Sub)
    End Sub
    ''' <summary>
    ''' Opens the dialog on rd as the toolbar does, runs steps on it and returns its result.
    ''' </summary>
    Private Shared Function Opened(ByVal rd As ReportDocument, ByVal steps As Action(Of Form)) As DialogResult
        ' Using disposes the form after ShowDialog returns.
        Using frm As New FrmReportField
            frm.pd = rd
            ' ShowDialog does not return until the form closes, so the steps are handed to Answer
            ' before it is called. Each caller's steps end by pressing CmdOk.
            Dim answer As New Answer(steps)
            Dim result As DialogResult = frm.ShowDialog()
            answer.Check()
            Return result
        End Using
    End Function

    ''' <summary>
    ''' The columns have ASCII names and no captions in GridSelectStyle. The fourth column, A1Name,
    ''' is shown as Name2, the numbered form of a caption that repeats the first column's Name.
    ''' </summary>
    <Fact>
    Public Sub Captions_that_begin_with_an_ASCII_letter_keep_their_names_and_a_repeated_one_is_numbered()
        Dim t As New DataTable("T")
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("Amount", GetType(Decimal))
        t.Columns.Add("Qty", GetType(Integer))
        t.Columns.Add("A1Name", GetType(String))
        t.Rows.Add("a", 1D, 2, "b")
        Dim rd As New ReportDocument(t)
        rd.GridPrintFields = "Name,Amount,Qty,A1Name"
        ' The style starts with only an Expressions entry for Amount. OK rewrites the whole style
        ' from the grid, so it then starts with the first field's index and caption.
        rd.GridSelectStyle = "Amount.Expressions=Qty*2"
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     Assert.Equal({"Name", "Amount", "Qty", "Name2"}, Column(Grid(dlg, "grdField"), "FieldNameAs"))
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        Assert.StartsWith("Name.Index=0,Name=Name,", rd.GridSelectStyle)
        ' The numbered caption is stored against the column code, so the captions stay distinct
        ' after OK.
        Assert.Contains(",A1Name=Name2,", rd.GridSelectStyle)
    End Sub

    <Fact>
    Public Sub Pickers_show_captions_on_the_statistics_tab_and_OK_stores_codes()
        Dim t As New DataTable("T")
        For Each c As String In {"dept", "name", "qty", "amt"}
            t.Columns.Add(c, If(c = "qty" OrElse c = "amt", GetType(Decimal), GetType(String)))
        Next
        t.Rows.Add("a", "b", 1D, 2D)
        Dim rd As New ReportDocument(t)
        rd.GridPrintFields = "dept,name,qty,amt"
        rd.GridSelectStyle = "dept=部门,name=姓名,qty=份数,amt=金额"
        rd.GridTotalFields = "amt"
        rd.GridSortFields = "dept"
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     ' Before tab 2 is shown, the picker's value holds
                                                     ' the codes as stored; after the switch, the pickers
                                                     ' hold captions.
                                                     Assert.Equal("amt", Ctl(Of CheckCombo)(dlg, "chcGridTotalFields").Value)
                                                     Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 2
                                                     Assert.Equal("部门", Ctl(Of CheckCombo)(dlg, "chcGridSortFields").Value)
                                                     Pick(Ctl(Of CheckCombo)(dlg, "chcGridTotalFields"), "份数")
                                                     ' The new pick is added after the existing one,
                                                     ' giving 金额,份数 in captions.
                                                     Assert.Equal("金额,份数", Ctl(Of CheckCombo)(dlg, "chcGridTotalFields").Value)
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        ' On OK the captions are turned back into codes, in the same order.
        Assert.Equal({"amt,qty", "dept"}, {rd.GridTotalFields, rd.GridSortFields})
    End Sub

    ''' <summary>
    ''' 份数 and 金额 share the group 用餐, so a move up or down jumps over both rows at once.
    ''' </summary>
    <Fact>
    Public Sub A_field_moved_past_a_column_group_passes_the_whole_group()
        Dim rd As ReportDocument = NewReport()
        rd.GridSelectStyle &= ",份数.Group=用餐,金额.Group=用餐"
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     Dim fields As DataGrid = Grid(dlg, "grdField")
                                                     fields.CurrentRowIndex = 1
                                                     ' 姓名 at row 1 moves down past the whole group to row
                                                     ' 3, and the cursor goes with it, so cmdUp brings it
                                                     ' straight back.
                                                     Click(dlg, "cmdDown")
                                                     Assert.Equal({"部门", "份数", "金额", "姓名", "日期", "备注"}, Column(fields, "FieldCode"))
                                                     Click(dlg, "cmdUp")
                                                     Assert.Equal({"部门", "姓名", "份数", "金额", "日期", "备注"}, Column(fields, "FieldCode"))
                                                     fields.CurrentRowIndex = 4
                                                     ' 日期 at row 4 moves up past the group to row 2.
                                                     Click(dlg, "cmdUp")
                                                     Assert.Equal({"部门", "姓名", "日期", "份数", "金额", "备注"}, Column(fields, "FieldCode"))
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        ' 备注 is still unticked, so five codes are stored, in the new order.
        Assert.Equal("部门,姓名,日期,份数,金额", rd.GridPrintFields)
    End Sub

    ''' <summary>
    ''' These moves happen in a list shortened by deletions, with the group 日期,备注 at the bottom; no
    ''' move may run past the last row.
    ''' </summary>
    <Fact>
    Public Sub Fields_moved_after_a_deletion_stay_within_the_rows_listed()
        Dim rd As ReportDocument = NewReport()
        rd.GridSelectStyle &= ",日期.Group=时间,备注.Group=时间"
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     Dim fields As DataGrid = Grid(dlg, "grdField")
                                                     fields.CurrentRowIndex = 1
                                                     ' Moving 姓名 up to row 0 puts 部门 at row 1, which the
                                                     ' click and CmdDel then remove, leaving five rows.
                                                     Click(dlg, "cmdUp")
                                                     ClickCell(fields, 1, "FieldNameAs")
                                                     Click(dlg, "CmdDel")
                                                     ' The last row moved down stays last.
                                                     fields.CurrentRowIndex = 4
                                                     ' Row 4 is now the last row, so moving it down
                                                     ' changes nothing.
                                                     Click(dlg, "cmdDown")
                                                     Assert.Equal({"姓名", "份数", "金额", "日期", "备注"}, Column(fields, "FieldCode"))
                                                     ' A row moved down past the group at the end.
                                                     fields.CurrentRowIndex = 2
                                                     ' 金额 at row 2 jumps down past 日期 and 备注 to the end.
                                                     Click(dlg, "cmdDown")
                                                     Assert.Equal({"姓名", "份数", "日期", "备注", "金额"}, Column(fields, "FieldCode"))
                                                     ' After another deletion, the last row moved up past that group.
                                                     ClickCell(fields, 0, "FieldNameAs")
                                                     ' Deleting 姓名 leaves 份数,日期,备注,金额. 金额, at the last
                                                     ' index 3, then moves up past the group to row 1.
                                                     Click(dlg, "CmdDel")
                                                     fields.CurrentRowIndex = 3
                                                     Click(dlg, "cmdUp")
                                                     Assert.Equal({"份数", "金额", "日期", "备注"}, Column(fields, "FieldCode"))
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        ' 备注 is still not ticked.
        Assert.Equal("份数,金额,日期", rd.GridPrintFields)
    End Sub

    ''' <summary>
    ''' The header string sets options on three items. Every option read into the grid must be
    ''' written back so the whole string compares equal, including the third item's \s2.5, which no
    ''' column shows.
    ''' </summary>
    <Fact>
    Public Sub Header_items_with_their_options_read_into_their_rows_and_OK_writes_them_back_unchanged()
        Dim rd As ReportDocument = NewReport()
        Dim header As String = "{[\h\s2\w10\n\a\f\r2\t宋体,12]附加文字}{[\v20\c]第二项}{[\s2.5\w10]缩进}"
        rd.PageHeader = header
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     Dim items As DataGrid = Grid(dlg, "grdHeader")
                                                     ' The left space (\s2, \s2.5 on the third) has no column in the grid.
                                                     Dim cells As String() = {"HeaderCheck", "HeaderLength", "HeaderMultiCol", "HeaderNextRow", "HeaderMultiRow", "HeaderFrame", "HeaderAlign", "HeaderFont", "HeaderExpressions", "HeaderContent"}
                                                     ' Only the first two rows are compared.
                                                     ' Convert.ToString gives an empty string for Nothing
                                                     ' or DBNull, so an unset font compares equal to "".
                                                     Assert.Equal({"False", "10", "False", "True", "True", "True", "右对齐2", "宋体,12", "[+附加项]", "附加文字"}, cells.Select(Function(c) Convert.ToString(Cell(items, 0, c))))
                                                     Assert.Equal({"True", "20", "True", "False", "False", "False", "居中", "", "[+附加项]", "第二项"}, cells.Select(Function(c) Convert.ToString(Cell(items, 1, c))))
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        Assert.Equal(header, rd.PageHeader)
    End Sub

    ''' <summary>
    ''' The parameter table holds the code {=d}. An added free item that names that code in its
    ''' content is kept in the header as typed.
    ''' </summary>
    <Fact>
    Public Sub An_added_item_that_names_a_page_parameter_is_kept_on_OK()
        Dim rd As ReportDocument = NewReport()
        Dim parameters As New DataTable()
        For Each c As String In {"ObjectCode", "ObjectName", "ObjectValue"}
            parameters.Columns.Add(c)
        Next
        parameters.Rows.Add("{=d}", "部门", "销售部")
        rd.PageParameterTable = parameters
        Assert.Equal(DialogResult.OK, Opened(rd, Sub(dlg)
                                                     Dim items As DataGrid = Grid(dlg, "grdHeader")
                                                     Ctl(Of TabControl)(dlg, Tabs).SelectedIndex = 0
                                                     Application.DoEvents()
                                                     Click(dlg, "cmdAdd")
                                                     ' [+附加项] marks free content, so the text is stored
                                                     ' as it stands, {=d} included.
                                                     Cell(items, 0, "HeaderExpressions") = "[+附加项]"
                                                     Cell(items, 0, "HeaderContent") = "部门:{=d}"
                                                     Click(dlg, "CmdOk")
                                                 End Sub))
        Assert.Equal("{[\v30]部门:{=d}}", rd.PageHeader)
    End Sub

    ''' <summary>
    ''' With no table, the dialog shows one warning box and ends with Cancel on its own.
    ''' </summary>
    <Fact>
    Public Sub A_report_without_a_table_warns_and_the_dialog_ends_with_Cancel()
        Dim rd As ReportDocument = NewReport()
        rd.PageTable = Nothing
        Dim texts As New List(Of String)
        ' The message box is answered by reading its text and closing it; nothing else is pressed.
        Dim box As New Answer(Sub(m)
                                  texts.Add(MessageText(m))
                                  m.Close()
                              End Sub)
        Using frm As New FrmReportField
            frm.pd = rd
            ' ShowDialog returns Cancel without any button of the dialog being clicked.
            Assert.Equal(DialogResult.Cancel, frm.ShowDialog())
        End Using
        box.Check()
        Assert.Equal({"报表没有数据，不能设置打印项目"}, texts)
    End Sub
End Class
