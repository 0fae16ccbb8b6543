' KHShared: the parameter marks of report titles, headers and footers, and the preview title.
Public Class KHSharedTests

    <Fact>
    Public Sub KHReplaceVariable_puts_parameter_values_in_place_of_their_marks()
        Dim parameters As New DataTable("PageParameter")
        parameters.Columns.Add("ObjectCode")
        parameters.Columns.Add("ObjectName")
        parameters.Columns.Add("ObjectValue")
        parameters.Rows.Add("{=dept}", "部门", "销售部")
        parameters.Rows.Add("{=date}", "日期", "2024/12/15")
        parameters.Rows.Add("{=price}", "单价", "$1.50")

        ' Marks match without case; a value is put in literally; an unknown mark stays.
        Assert.Equal("部门: 销售部 日期: 2024/12/15 单价: $1.50 {=other}", KHShared.KHReplaceVariable("部门: {=DEPT} 日期: {=date} 单价: {=price} {=other}", parameters))
        ' Text without marks, or no parameter table, comes back unchanged.
        Assert.Equal("月报表", KHShared.KHReplaceVariable("月报表", parameters))
        Assert.Equal("部门: {=dept}", KHShared.KHReplaceVariable("部门: {=dept}", Nothing))
        Assert.Null(KHShared.KHReplaceVariable(Nothing, parameters))
    End Sub

    <Fact>
    Public Sub KhShowDebugString_gives_the_verbose_title_only_while_the_debug_switch_is_on()
        Assert.Equal("报表--打印预览", KHShared.KhShowDebugString("报表--打印预览", "报表--打印预览: 1> 正在复制表格副本......"))
        Dim debugSwitch As BooleanSwitch = CType(GetType(KHShared).GetField("swShowDebugString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), BooleanSwitch)
        debugSwitch.Enabled = True
        Try
            Assert.Equal("报表--打印预览: 1> 正在复制表格副本......", KHShared.KhShowDebugString("报表--打印预览", "报表--打印预览: 1> 正在复制表格副本......"))
        Finally
            debugSwitch.Enabled = False
        End Try
    End Sub

End Class
