Imports KHCSharpLibrary.Combos

''' <summary>
''' 过滤条件: FrmFieldFind opened from the preview's toolbar builds a row filter from its rows of
''' relation, field, condition and value; OK sets GridPrintWhere and the preview is drawn anew.
''' </summary>
Public Class FrmFieldFindTests
    ''' <summary>
    ''' Adds one row as the user does: the field, the condition, the value, then 添加.
    ''' </summary>
    Private Shared Sub AddRow(ByVal dlg As Form, ByVal field As String, ByVal condition As String, ByVal value As String, Optional ByVal relation As String = Nothing)
        ' The field combo is set by value rather than by displayed text, so a field is named by
        ' its column code.
        Ctl(Of ComboBox)(dlg, "cboField").SelectedValue = field
        ' The condition items carry a space on each side, as in " 等于 ", and SelectedItem only
        ' matches an item that is exactly equal.
        Ctl(Of ComboBox)(dlg, "cboCondition").SelectedItem = condition
        ' With no relation given, the relation combo keeps its current item. The list shows that
        ' as " and " on every row but the first.
        If relation IsNot Nothing Then Ctl(Of ComboBox)(dlg, "cboRelation").SelectedItem = relation
        ' The value is left alone for conditions that take none, such as 空值 and 非空.
        If value IsNot Nothing Then Ctl(Of CheckCombo)(dlg, "chcFieldValue").Value = value
        Click(dlg, "cmdAdd")
    End Sub

    ''' <summary>
    ''' Reads the 姓名 column of each row, in table order, so assertions can compare the rows a filter
    ''' keeps.
    ''' </summary>
    Private Shared Function Names(ByVal t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("姓名"))).ToArray()
    End Function

    <Fact>
    Public Sub Filter_from_the_toolbar_shows_only_the_matching_rows_and_OK_on_an_empty_list_clears_it()
        ' NewReport uses MealTable: row i has department i Mod 3, 份数 1 + i Mod 2, date 14 Dec plus
        ' i Mod 4 days, and 备注 only when i Mod 5 = 0.
        Dim p As New Preview(NewReport())
        Dim sql As String = Nothing
        p.Run(Sub()
                  ' Press fails the test unless the preview draws a new layout after the dialog is
                  ' answered.
                  Assert.True(p.Press("过滤条件",
                      Sub(dlg)
                          Assert.Equal("用餐记录", dlg.Text)
                          Dim fields As ComboBox = Ctl(Of ComboBox)(dlg, "cboField")
                          ' The field list holds the six table columns in column order, then 自定义,
                          ' as DataRowView items read through their FieldName.
                          Assert.Equal({"部门", "姓名", "份数", "金额", "日期", "备注", "自定义"}, fields.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("FieldName"))).ToArray())
                          ' In: the values picked in the value box's drop-down, the column's distinct values.
                          fields.SelectedValue = "部门"
                          ' 包括 takes several values, so the value box is filled by ticking
                          ' drop-down nodes instead of being set directly.
                          Ctl(Of ComboBox)(dlg, "cboCondition").SelectedItem = " 包括 "
                          Pick(Ctl(Of CheckCombo)(dlg, "chcFieldValue"), "销售部", "财务部")
                          Click(dlg, "cmdAdd")
                          ' A date range, contains, is null, equals.
                          AddRow(dlg, "日期", " 大于等于 ", "2026/12/15")
                          ' The upper bound 小于等于 16 Dec comes out as 日期<'2026/12/17', so every
                          ' time within the 16th is kept.
                          AddRow(dlg, "日期", " 小于等于 ", "2026/12/16")
                          AddRow(dlg, "姓名", " 包含 ", "1")
                          AddRow(dlg, "备注", " 空值 ", Nothing)
                          AddRow(dlg, "份数", " 等于 ", "2")
                          Dim list As ListView = Ctl(Of ListView)(dlg, "LvwConditionList")
                          ' Only the first row has an empty relation; each row added after it gets
                          ' " and ".
                          Assert.Equal({"", " and ", " and ", " and ", " and ", " and "}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                          ' The two ticked values are joined with a comma in the value column.
                          Assert.Equal({"部门", " 包括 ", "销售部,财务部"}, {list.Items(0).SubItems(1).Text, list.Items(0).SubItems(2).Text, list.Items(0).SubItems(3).Text})
                          Click(dlg, "cmdOk")
                          ' ReturnSql is read inside the answer, while the dialog object is still
                          ' at hand.
                          sql = CType(dlg, FrmFieldFind).ReturnSql
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal(sql, p.Report.GridPrintWhere)
                  ' Worked through: 员工1, 13 and 21 are the only rows where i Mod 3 < 2, i Mod 4 is
                  ' 1 or 2, the name contains 1, i Mod 5 ≠ 0 and i is odd. 员工19, for example,
                  ' fails on its date.
                  Assert.Equal({"员工1", "员工13", "员工21"}, Names(p.Report.GetReportTable()))

                  ' A new dialog starts with an empty list: OK clears the filter.
                  Assert.True(p.Press("过滤条件",
                      Sub(dlg)
                          Assert.Equal(0, Ctl(Of ListView)(dlg, "LvwConditionList").Items.Count)
                          Click(dlg, "cmdOk")
                      End Sub), "the preview was not drawn anew")
                  ' A dialog closed with no rows gives an empty filter, and GetReportTable returns
                  ' all 24 rows again.
                  Assert.Equal("", p.Report.GridPrintWhere)
                  Assert.Equal(24, p.Report.GetReportTable().Rows.Count)
              End Sub)
        ' sql was captured by the first dialog, so this checks each condition's translation. Note
        ' that 等于 on an Int32 column still quotes its value, as '2'.
        Assert.Equal("部门 in('销售部','财务部') and 日期>='2026/12/15' and 日期<'2026/12/17' and 姓名 like '%1%' and 备注 is null and 份数='2'", sql)
    End Sub
    ''' <summary>
    ''' Opens the dialog on the meals, with the field table given or none (it lists the table's
    ''' columns), runs steps on it, and returns the filter that OK gave and the names it selects.
    ''' </summary>
    Private Shared Function Filtered(ByVal steps As Action(Of Form), ByRef sql As String, Optional ByVal fields As DataTable = Nothing) As String()
        ' Each call builds a fresh table, so the filter that OK gives is run against untouched
        ' data.
        Dim t As DataTable = MealTable()
        Using frm As New FrmFieldFind
            frm.tabData = t
            frm.tabField = fields
            ' The Answer is created before ShowDialog because ShowDialog blocks; its timer ticks
            ' inside the dialog's modal loop.
            Dim opened As New Answer(Sub(dlg)
                                         steps(dlg)
                                         Click(dlg, "cmdOk")
                                     End Sub)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            opened.Check()
            sql = frm.ReturnSql
        End Using
        ' DataTable.Select runs the dialog's filter on the same table, so a wrong expression fails
        ' here or selects the wrong names.
        Return t.Select(sql).Select(Function(r) CStr(r("姓名"))).ToArray()
    End Function

    <Fact>
    Public Sub An_opened_bracket_is_closed_a_deleted_first_row_gives_its_relation_up_and_Enter_in_the_value_adds_a_row()
        Dim sql As String = Nothing
        Dim names As String() = Filtered(Sub(dlg)
                                             AddRow(dlg, "日期", " 空值 ", Nothing)
                                             AddRow(dlg, "部门", " 等于 ", "销售部")
                                             ' " and (" opens a bracket that no later row closes.
                                             ' The expected filter shows it closed at the end.
                                             AddRow(dlg, "份数", " 等于 ", "1", " and (")
                                             ' Typed into the value box and ended with Enter.
                                             Ctl(Of ComboBox)(dlg, "cboField").SelectedValue = "金额"
                                             Ctl(Of ComboBox)(dlg, "cboCondition").SelectedItem = " 大于 "
                                             Ctl(Of ComboBox)(dlg, "cboRelation").SelectedItem = " or "
                                             Dim box As TextBox = Ctl(Of CheckCombo)(dlg, "chcFieldValue").Controls.OfType(Of TextBox)().Single()
                                             box.Text = "25"
                                             ' OnKeyPress is invoked through reflection with
                                             ' character 13, which raises the Enter key press on
                                             ' the value box directly.
                                             GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, New Object() {New KeyPressEventArgs(ChrW(13))})
                                             ' The Enter press added the row and emptied the value
                                             ' box.
                                             Assert.Equal("", Ctl(Of CheckCombo)(dlg, "chcFieldValue").Value)
                                             Dim list As ListView = Ctl(Of ListView)(dlg, "LvwConditionList")
                                             Assert.Equal(4, list.Items.Count)
                                             list.Items(0).Selected = True
                                             ' Deleting row 0 (日期 is null) leaves 部门 first, and
                                             ' its " and " becomes the empty relation that a first
                                             ' row has.
                                             Click(dlg, "cmdDel")
                                             Assert.Equal({"", " and (", " or "}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                                         End Sub, sql)
        Assert.Equal("部门='销售部' and (份数='1' or 金额>'25')", sql)
        ' 销售部 means i Mod 3 = 0. Within that, 份数 = 1 (i even) gives 0, 6, 12 and 18, and 金额 > 25
        ' (10 + i, so i ≥ 16) adds 21.
        Assert.Equal({"员工0", "员工6", "员工12", "员工18", "员工21"}, names)
    End Sub

    <Fact>
    Public Sub Not_equal_and_after_on_a_date_not_in_starts_with_ends_with_and_not_null()
        Dim sql As String = Nothing
        Dim names As String() = Filtered(Sub(dlg)
                                             AddRow(dlg, "日期", " 不等于 ", "2026/12/17")
                                             AddRow(dlg, "日期", " 大于 ", "2026/12/14")
                                             AddRow(dlg, "部门", " 不包括 ", "后勤部")
                                             AddRow(dlg, "姓名", " 左包含 ", "员工1")
                                             AddRow(dlg, "姓名", " 右包含 ", "0")
                                             AddRow(dlg, "备注", " 非空 ", Nothing)
                                         End Sub, sql)
        ' 不等于 a day excludes the whole day, 大于 a day starts at the next day, 左包含 and 右包含 anchor
        ' the like pattern at one end, and 非空 becomes is not null.
        Assert.Equal("(日期 < '2026/12/17' or 日期>'2026/12/17 23:59:59') and 日期>='2026/12/15' and 部门 not in('后勤部') and 姓名 like '员工1%' and 姓名 like '%0' and 备注 is not null", sql)
        ' Only 员工10 passes every condition: its name starts with 员工1 and ends with 0, i Mod 4 = 2,
        ' i Mod 3 = 1, and i Mod 5 = 0 gives it a 备注.
        Assert.Equal({"员工10"}, names)
    End Sub

    <Fact>
    Public Sub A_read_only_date_picker_field_equal_to_a_day_takes_the_whole_day()
        Dim fields As New DataTable()
        For Each c As String In {"TableCode", "FieldCode", "FieldCodeAS", "FieldName", "FieldDataSource", "FieldObjectType"}
            fields.Columns.Add(c)
        Next
        ' The combo is still set by 日期, though this row's FieldName is 用餐日期.
        fields.PrimaryKey = {fields.Columns("FieldCodeAS")}
        fields.Rows.Add("", "日期", "日期", "用餐日期", "", "DatePickerReadOnly")
        Dim sql As String = Nothing
        Filtered(Sub(dlg) AddRow(dlg, "日期", " 等于 ", "2026/12/15"), sql, fields)
        ' Because the field is DatePickerReadOnly, 等于 a day becomes a range from midnight to
        ' 23:59:59 of that day.
        Assert.Equal("(日期 >= '2026/12/15' and 日期<='2026/12/15 23:59:59')", sql)
    End Sub

    ''' <summary>
    ''' Clicks, answering the name box (InputBox) that it opens with name, or with the name offered.
    ''' </summary>
    Private Shared Sub Named(ByVal name As String, ByVal click As Action)
        Dim box As New Answer(Sub(f)
                                  ' With name Nothing, the text the box offers is kept and
                                  ' accepted as it is.
                                  If name IsNot Nothing Then f.Controls.OfType(Of TextBox)().Single().Text = name
                                  f.Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                              End Sub)
        click()
        box.Check()
    End Sub

    <Fact>
    Public Sub Saved_conditions_are_kept_in_the_resource_table_and_each_name_loads_its_own()
        Dim saved As New DataTable()
        For Each c As String In {"ResourceObject", "ResourceName", "ResourceValue"}
            saved.Columns.Add(c)
        Next
        ' Each saved condition is one row of the resource table: 查询条件 as the object, the name, and
        ' one group of five braced parts for each list row, with the relation empty for the first
        ' row.
        saved.Rows.Add("查询条件", "甲", "{部门}{}{部门}{ 等于 }{销售部}")
        saved.Rows.Add("查询条件", "乙", "{部门}{}{部门}{ 等于 }{财务部}")
        Using frm As New FrmFieldFind
            frm.tabData = MealTable()
            frm.FunctionID = 1
            frm.UserID = 2
            frm.ResourceManage = saved
            Dim opened As New Answer(Sub(dlg)
                                         Dim names As ComboBox = Ctl(Of ComboBox)(dlg, "cboResource")
                                         Dim list As ListView = Ctl(Of ListView)(dlg, "LvwConditionList")
                                         Dim values As Func(Of String()) = Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text).ToArray()
                                         ' 甲 cleared: 乙, now first of the names, loads its own rows.
                                         names.SelectedIndex = 1
                                         ' The final table shows that after this save, 甲 no longer
                                         ' has a row.
                                         Click(dlg, "cmdSave")
                                         names.SelectedIndex = 1
                                         Assert.Equal({"财务部"}, values())
                                         ' A new condition starts empty, with nothing to delete.
                                         names.SelectedIndex = 0
                                         Click(dlg, "cmdDel")
                                         Assert.Empty(values())
                                         ' One saved under a new name loads again by it.
                                         AddRow(dlg, "姓名", " 包含 ", "1")
                                         Named("丙", Sub() Click(dlg, "cmdSave"))
                                         ' Index 0 is selected first so that choosing index 2 is a
                                         ' change and reloads 丙's rows.
                                         names.SelectedIndex = 0
                                         names.SelectedIndex = 2
                                         Assert.Equal({"1"}, values())
                                         ' 乙 with a row added, saved under its name.
                                         names.SelectedIndex = 1
                                         AddRow(dlg, "份数", " 等于 ", "2")
                                         Named(Nothing, Sub() Click(dlg, "cmdSave"))
                                         Click(dlg, "cmdOk")
                                     End Sub)
            ' The result is kept until Check has run, so that a failure inside the answer is
            ' reported before a wrong dialog result.
            Dim result As DialogResult = frm.ShowDialog()
            opened.Check()
            Assert.Equal(DialogResult.OK, result)
        End Using
        ' 甲 is gone, and 乙's value has the added row appended with its relation " and ". The rows
        ' are read in table order, 乙 before 丙.
        Assert.Equal({"乙|{部门}{}{部门}{ 等于 }{财务部}{份数}{ and }{份数}{ 等于 }{2}", "丙|{姓名}{}{姓名}{ 包含 }{1}"}, saved.Select().Select(Function(r) r("ResourceName") & "|" & r("ResourceValue")))
    End Sub
End Class
