''' <summary>
''' The rules the report's jobs rest on: its style and settings strings, header and footer marks,
''' computed, numbered, added and empty columns, cell text, and layouts that the jobs reach.
''' </summary>
Public Class ReportDocumentRuleTests
    <Fact>
    Public Sub Styles_and_settings_are_read_by_their_whole_key_in_any_case()
        Dim rd As New ReportDocument()
        ' The keys are 总金额, 金额 and 金额.Dec; a key must match whole, so 金额 doesn't hit 总金额, and 额
        ' hits nothing and gives the default -.
        Dim styles As String = "总金额=Total,金额=Amount,金额.Dec=2"
        Assert.Equal("Amount", rd.GetSelectStyle("金额", styles, "-"))
        ' Key case is ignored: 金额.DEC finds 金额.Dec.
        Assert.Equal("2", rd.GetSelectStyle("金额.DEC", styles, "-"))
        Assert.Equal("-", rd.GetSelectStyle("额", styles, "-"))
        ' styles is changed in place: the value is replaced where the entry stands, and the key is
        ' written in lower case.
        rd.PutSelectStyle("金额.Dec", "3", styles)
        Assert.Equal("总金额=Total,金额=Amount,金额.dec=3", styles)
        ' An absent key is added and can then be read back.
        rd.PutSelectStyle("日期", "Date", styles)
        Assert.Equal("Date", rd.GetSelectStyle("日期", styles, "-"))

        ' Settings live in PDPropertys, separated by ChrW(26), their keys in lower case.
        rd.PaperCols = 2
        rd.PaperColsSpace = 40
        ' Setting PaperCols again updates its entry in place; only properties that were set are
        ' written.
        rd.PaperCols = 3
        Assert.Equal("papercols=3" & ChrW(26) & "papercolsspace=40", rd.PDPropertys)
        ' PaperRows and PaperRowsSpace, never set, read as 0 and 30.
        Assert.Equal({3, 40, 0, 30}, {rd.PaperCols, rd.PaperColsSpace, rd.PaperRows, rd.PaperRowsSpace})
        ' Lookup in PDPropertys also ignores key case.
        Assert.Equal("3", rd.GetPDPropertys("PAPERCOLS", rd.PDPropertys, "-"))
    End Sub

    <Fact>
    Public Sub Header_and_footer_marks_turn_into_names_or_values_and_back()
        Dim rd As New ReportDocument()
        ' Two entries of three parts each, code, name and value; the second value is a date at
        ' midnight.
        rd.HeaderFooterField = "制表" & ChrW(24) & "制表人" & ChrW(24) & "张三" & ChrW(24) & "日期" & ChrW(24) & "打印日期" & ChrW(24) & "2026/12/15 0:00:00"
        Dim codes As String = "{[\l0][制表]}{[\r0][日期]}"
        ' In the value text a midnight date loses its time.
        Dim values As String = rd.HeaderFooterCodeToValue(codes)
        Assert.Equal("{[\l0]制表人: 张三}{[\r0]打印日期: 2026/12/15}", values)
        ' ValueToCode reverses CodeToValue and leaves text already in codes unchanged.
        Assert.Equal(codes, rd.HeaderFooterValueToCode(values))
        Assert.Equal(codes, rd.HeaderFooterValueToCode(codes))
        Dim names As String = rd.HeaderFooterCodeToName(codes)
        ' CodeToName puts each name in brackets, and NameToCode reverses it.
        Assert.Equal("{[\l0][制表人]}{[\r0][打印日期]}", names)
        Assert.Equal(codes, rd.HeaderFooterNameToCode(names))
    End Sub

    <Fact>
    Public Sub Cell_text_blanks_zeros_formats_numbers_and_drops_midnight()
        Dim rd As New ReportDocument()
        ' With the flag True, zero is blank and a nonzero value gets a thousands separator and the
        ' 2 decimals asked for.
        Assert.Equal("", rd.GetFieldValue("Decimal", 2, True, "0.00"))
        Assert.Equal("1,234.50", rd.GetFieldValue("Decimal", 2, True, "1234.5"))
        ' With one decimal 1234.46 rounds to 1234.5; -1 keeps the decimals of the text.
        Assert.Equal("1234.5", rd.GetFieldValue("Decimal", 1, False, "1234.46"))
        Assert.Equal("1234.46", rd.GetFieldValue("Decimal", -1, False, "1234.46"))
        ' A date at midnight shows the date only; a date with any other time keeps the time.
        Assert.Equal("2026/12/15", rd.GetFieldValue("DateTime", -1, False, New Date(2026, 12, 15).ToString()))
        Assert.Equal("2026/12/15 8:30:00", rd.GetFieldValue("DateTime", -1, False, New Date(2026, 12, 15, 8, 30, 0).ToString()))
        ' A String "0" stays as it is, with the flag False.
        Assert.Equal("0", rd.GetFieldValue("String", -1, False, "0"))
    End Sub

    <Fact>
    Public Sub Computed_columns_print_when_they_are_print_fields()
        Dim rd As ReportDocument = StaffReport(StaffTable(6))
        ' Two computed columns are defined, 双倍 = 金额*2 (captioned Double) and 三倍 = 金额*3; only 双倍 is
        ' added to GridPrintFields, so 三倍 doesn't reach the table.
        rd.GridSelectStyle &= ",NewFieldCode=双倍,双倍.Expressions=金额*2,双倍=Double,NewFieldCode=三倍,三倍.Expressions=金额*3"
        rd.GridPrintFields &= ",双倍"
        Dim t As DataTable = rd.GetReportTable()
        Assert.Equal({"Dept", "Team", "Name", "Amount", "Date", "Double"}, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.All(t.Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal(CDec(r("Amount")) * 2, CDec(r("Double"))))
    End Sub

    <Fact>
    Public Sub Print_fields_follow_their_Index_after_the_row_number_and_before_added_columns()
        Dim rd As ReportDocument = StaffReport(StaffTable(6))
        ' 姓名 and 金额 take Index 1 and 2 and come first among the print fields; the others keep
        ' their print order.
        rd.GridSelectStyle &= ",姓名.Index=1,金额.Index=2"
        rd.GridIsRowAutoNumber = True
        ' Two added columns with the same name and width 6.
        rd.GridAdjunctFields = "签名:6,签名:6"
        Dim t As DataTable = Nothing
        Assert.Empty(MessagesDuring(Sub() t = rd.GetReportTable()))
        ' 序号 leads; each added column's name is padded with leading spaces to 6 characters, and
        ' the repeated 签名 gets a 1 before padding.
        Assert.Equal({"序号", "Name", "Amount", "Dept", "Team", "Date", "    签名", "   签名1"}, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, t.Rows.Cast(Of DataRow)().Select(Function(r) r("序号").ToString()))
        Assert.Equal(StaffName(1), t.Rows(0)("Name"))
        ' The added columns' cells stay empty.
        Assert.All(t.Rows.Cast(Of DataRow)(), Sub(r) Assert.True(IsDBNull(r("    签名"))))
    End Sub

    <Fact>
    Public Sub Row_to_column_gives_each_category_value_one_column_in_each_pair()
        ' Two pairs on 金额: 甲's A also names a column in 乙's pair, and 甲's AB comes before A.
        Dim table As New DataTable()
        table.Columns.Add("名", GetType(String))
        table.Columns.Add("甲", GetType(String))
        table.Columns.Add("乙", GetType(String))
        table.Columns.Add("金额", GetType(Decimal))
        ' 甲 holds AB, A, A and 乙 holds X, A, A.
        table.Rows.Add("一", "AB", "X", 1D)
        table.Rows.Add("二", "A", "A", 2D)
        table.Rows.Add("三", "A", "A", 3D)
        Dim rd As New ReportDocument(table)
        rd.PaperCols = 1
        rd.GridSelectStyle = "金额=Amt"
        rd.GridTotalFields = "金额"
        rd.GridIsSumTotal = False
        rd.GridRowToColFields = "甲,金额,乙,金额"
        Dim t As DataTable = rd.GetReportTable()
        Dim cells As Func(Of String, String()) = Function(c) t.Rows.Cast(Of DataRow)().Select(Function(r) r(c).ToString()).ToArray()
        ' Each pair makes one Amt column per value; the 乙 pair's A would repeat AmtA and becomes
        ' AmtA1, and AmtA comes before AmtAB although AB comes first in the rows.
        Assert.Equal({"名", "AmtA", "AmtAB", "Amt", "AmtA1", "AmtX"}, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        ' A row's amount appears only under its own value's column, and its other cells are empty.
        Assert.Equal({"", "2", "3"}, cells("AmtA"))
        Assert.Equal({"1", "", ""}, cells("AmtAB"))
        Assert.Equal({"", "2", "3"}, cells("AmtA1"))
    End Sub

    <Fact>
    Public Sub Empty_columns_and_rows_are_left_out_when_asked()
        Dim table As DataTable = StaffTable(6)
        ' 备注 is added with no values.
        table.Columns.Add("备注", GetType(String))
        ' 员工02 gets a zero amount and 员工04 a null one.
        table.Rows(1)("金额") = 0D
        table.Rows(3)("金额") = DBNull.Value
        Dim rd As New ReportDocument(table)
        rd.GridTotalFields = "金额"
        rd.GridIsSumTotal = False
        rd.GridIsDeleteColNull = True
        rd.GridIsDeleteRowNull = True
        Dim t As DataTable = rd.GetReportTable()
        Assert.Equal({"部门", "组", "姓名", "金额", "日期"}, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        ' 备注 is dropped as empty, and the rows of 员工02 and 员工04 are left out.
        Assert.Equal({StaffName(1), StaffName(3), StaffName(5), StaffName(6)}, t.Rows.Cast(Of DataRow)().Select(Function(r) r("姓名")))

        ' Without the switches, only a column styled IsNoNull is checked.
        rd = New ReportDocument(table)
        ' 备注 is empty and is dropped, while 日期 is filled in every row and stays; no row is
        ' dropped.
        rd.GridSelectStyle = "备注.IsNoNull=True,日期.IsNoNull=True"
        t = rd.GetReportTable()
        Assert.Equal({"部门", "组", "姓名", "金额", "日期"}, t.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal(6, t.Rows.Count)
    End Sub

    <Fact>
    Public Sub Page_totals_turned_on_after_a_layout_give_what_a_new_report_gives()
        Dim reports As New List(Of ReportDocument)
        ' Two reports alike except for GridIsPageTotal.
        For Each pageTotal As Boolean In {False, True}
            Dim rd As ReportDocument = StaffReport(StaffTable(6))
            rd.GridTotalFields = "金额"
            rd.GridSortFields = "部门"
            rd.GridSumFields = "部门"
            rd.GridIsSumTotal = False
            rd.GridIsPageTotal = pageTotal
            reports.Add(rd)
        Next
        ' The first report is laid out once with page totals off, then they are turned on; its
        ' table must then match the report made with them on.
        reports(0).GetReportTable()
        reports(0).GridIsPageTotal = True
        Dim rows As Func(Of ReportDocument, String()) = Function(rd) rd.GetReportTable().Rows.Cast(Of DataRow)().Select(Function(r) r("Dept").ToString() & "|" & CDec(r("Amount")).ToString("0.0")).ToArray()
        ' 小计 157.5 for 财务部 (员工04–06) and 63.0 for 销售部 (员工01–03).
        Assert.Equal({"小计|157.5", "小计|63.0"}, rows(reports(1)).Where(Function(r) r.StartsWith("小计")))
        Assert.Equal(rows(reports(1)), rows(reports(0)))
    End Sub

    <Fact>
    Public Sub An_empty_table_previews_one_page_of_blank_rows()
        ' StaffTable(0) has its columns but no rows.
        Dim rd As ReportDocument = StaffReport(StaffTable(0))
        Dim pages As List(Of Page) = PreviewPages(rd)
        Assert.Single(pages)
        Assert.True(pages(0).Has("员工金额表", rd.FontTitle) AndAlso pages(0).Has("Amount", Bold(rd.FontGrid)))
        Assert.True(pages(0).Has("第1页/共1页", PageNumberFont(rd)))
        Assert.Empty(rd.GetReportTable().Rows)
    End Sub

    <Fact>
    Public Sub A_narrow_table_goes_several_across_a_sheet_when_PaperCols_is_0()
        Dim rd As ReportDocument = StaffReport(StaffTable(99))
        ' PaperCols 0 with only two narrow fields lets the grid repeat across the sheet, so at
        ' least three titles share one line.
        rd.PaperCols = 0
        rd.GridPrintFields = "姓名,金额"
        Dim pages As List(Of Page) = PreviewPages(rd)
        Assert.Single(pages)
        Dim titles As List(Of Point) = pages(0).Find("员工金额表", rd.FontTitle)
        Assert.True(titles.Count >= 3 AndAlso titles.All(Function(p) p.Y = titles(0).Y))
        For i As Integer = 1 To 99
            Assert.True(pages(0).Find(StaffName(i), rd.FontGrid).Count = 1, StaffName(i))
        Next
        ' The 99 rows flow on into the next copy across: 员工99 lies right of the second title.
        Assert.True(pages(0).Find(StaffName(99), rd.FontGrid).Single().X > titles(1).X)
    End Sub

    <Fact>
    Public Sub A_cell_too_long_for_its_column_goes_on_in_the_rows_under_it()
        Dim table As DataTable = StaffTable(6)
        ' A 60-character name, far wider than the 姓名 column.
        table.Rows(0)("姓名") = String.Concat(Enumerable.Repeat("甲乙丙丁戊己庚辛壬癸", 6))
        Dim rd As ReportDocument = StaffReport(table)
        Dim page As Page = PreviewPages(rd).Single()
        Dim f As Font = rd.FontGrid
        Dim first As Point = page.Find("甲乙丙丁戊己庚辛壬癸甲乙", f)(0)
        ' row3 − row2 is the height of one ordinary row.
        Dim row2 As Integer = page.Find(StaffName(2), f).Single().Y, row3 As Integer = page.Find(StaffName(3), f).Single().Y
        ' The last 壬癸 lies below the start of the name, so the text wraps downward.
        Assert.True(page.Find("壬癸", f).Last().Y > first.Y)
        ' Two rows for the first staff (glyph tops differ by a pixel).
        Assert.InRange(row2 - first.Y, 2 * (row3 - row2) - 2, 2 * (row3 - row2) + 2)
        ' The table keeps its six rows: the wrapping happens only when the page is drawn.
        Assert.Equal(6, rd.GetReportTable().Rows.Count)
    End Sub
End Class
