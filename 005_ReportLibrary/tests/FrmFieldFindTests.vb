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
        Ctl(Of ComboBox)(dlg, "cboField").SelectedValue = field
        Ctl(Of ComboBox)(dlg, "cboCondition").SelectedItem = condition
        If relation IsNot Nothing Then Ctl(Of ComboBox)(dlg, "cboRelation").SelectedItem = relation
        If value IsNot Nothing Then Ctl(Of CheckCombo)(dlg, "chcFieldValue").Value = value
        Click(dlg, "cmdAdd")
    End Sub

    Private Shared Function Names(ByVal t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("姓名"))).ToArray()
    End Function

    <Fact>
    Public Sub Filter_from_the_toolbar_shows_only_the_matching_rows_and_OK_on_an_empty_list_clears_it()
        Dim p As New Preview(NewReport())
        Dim sql As String = Nothing
        p.Run(Sub()
                  Assert.True(p.Press("过滤条件",
                      Sub(dlg)
                          Assert.Equal("用餐记录", dlg.Text)
                          Dim fields As ComboBox = Ctl(Of ComboBox)(dlg, "cboField")
                          Assert.Equal({"部门", "姓名", "份数", "金额", "日期", "备注", "自定义"}, fields.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("FieldName"))).ToArray())
                          ' In: the values picked in the value box's drop-down, the column's distinct values.
                          fields.SelectedValue = "部门"
                          Ctl(Of ComboBox)(dlg, "cboCondition").SelectedItem = " 包括 "
                          Pick(Ctl(Of CheckCombo)(dlg, "chcFieldValue"), "销售部", "财务部")
                          Click(dlg, "cmdAdd")
                          ' A date range, contains, is null, equals.
                          AddRow(dlg, "日期", " 大于等于 ", "2026/12/15")
                          AddRow(dlg, "日期", " 小于等于 ", "2026/12/16")
                          AddRow(dlg, "姓名", " 包含 ", "1")
                          AddRow(dlg, "备注", " 空值 ", Nothing)
                          AddRow(dlg, "份数", " 等于 ", "2")
                          Dim list As ListView = Ctl(Of ListView)(dlg, "LvwConditionList")
                          Assert.Equal({"", " and ", " and ", " and ", " and ", " and "}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                          Assert.Equal({"部门", " 包括 ", "销售部,财务部"}, {list.Items(0).SubItems(1).Text, list.Items(0).SubItems(2).Text, list.Items(0).SubItems(3).Text})
                          Click(dlg, "cmdOk")
                          sql = CType(dlg, FrmFieldFind).ReturnSql
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal(sql, p.Report.GridPrintWhere)
                  Assert.Equal({"员工1", "员工13", "员工21"}, Names(p.Report.GetReportTable()))

                  ' A new dialog starts with an empty list: OK clears the filter.
                  Assert.True(p.Press("过滤条件",
                      Sub(dlg)
                          Assert.Equal(0, Ctl(Of ListView)(dlg, "LvwConditionList").Items.Count)
                          Click(dlg, "cmdOk")
                      End Sub), "the preview was not drawn anew")
                  Assert.Equal("", p.Report.GridPrintWhere)
                  Assert.Equal(24, p.Report.GetReportTable().Rows.Count)
              End Sub)
        Assert.Equal("部门 in('销售部','财务部') and 日期>='2026/12/15' and 日期<'2026/12/17' and 姓名 like '%1%' and 备注 is null and 份数='2'", sql)
    End Sub
End Class
