' The jobs of TableDataHelper (DataTable build, copy, group, field get/set) and the rules they rest on.
Public Class TableDataHelperTests

    ' Code, Name, Qty rows in the order given; Qty is Int32.
    Private Shared Function Items() As DataTable
        Dim t As DataTable = TableDataHelper.KHTableNew("Items", "Code,Name,Qty=System.Int32")
        For Each r In New Object()() {New Object() {"A", "aa", 2}, New Object() {"B", "ba", 3}, New Object() {"A", "ab", 1}, New Object() {"C", "ca", 5}, New Object() {"A", "ac", 4}}
            t.Rows.Add(r)
        Next
        Return t
    End Function

    <Fact>
    Public Sub KHTableNew_builds_typed_columns_and_KHTableAddColumn_adds_only_new_ones()
        Dim t As DataTable = TableDataHelper.KHTableNew("T", "Id=System.Int32,Name")
        Assert.Equal("T", t.TableName)
        Assert.Equal(GetType(Integer), t.Columns("Id").DataType)
        Assert.Equal(GetType(String), t.Columns("Name").DataType)

        ' An existing column keeps its type; the type name is matched without case.
        TableDataHelper.KHTableAddColumn(t, "Name=System.Int32,Price=system.decimal")
        Assert.Equal(3, t.Columns.Count)
        Assert.Equal(GetType(String), t.Columns("Name").DataType)
        Assert.Equal(GetType(Decimal), t.Columns("Price").DataType)

        Dim created As DataTable = Nothing
        TableDataHelper.KHTableAddColumn(created, "A")
        Assert.NotNull(created)
        Assert.Equal("A", created.Columns(0).ColumnName)
        Assert.Throws(Of TypeLoadException)(Sub() TableDataHelper.KHTableAddColumn(t, "X=int"))
    End Sub

    <Fact>
    Public Sub KHTableCopy_takes_renamed_fields_of_the_filtered_rows_in_sort_order()
        Dim t As DataTable = Items()
        Dim copy As DataTable = TableDataHelper.KHTableCopy(t, "Code=ItemCode,Qty", "Qty>1", "Qty desc", Nothing, "Out")
        Assert.Equal("Out", copy.TableName)
        Assert.Equal(New String() {"ItemCode", "Qty"}, (From c As DataColumn In copy.Columns Select c.ColumnName).ToArray())
        Assert.Equal(New Object() {5, 4, 3, 2}, (From r As DataRow In copy.Rows Select r("Qty")).ToArray())
        Assert.Equal("C", copy.Rows(0)("ItemCode"))
        Assert.All(copy.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(DataRowState.Unchanged, r.RowState))
    End Sub

    <Fact>
    Public Sub KHTableCopy_with_a_filter_and_no_sort_keeps_the_table_order()
        Dim t As DataTable = Items()
        ' The report's 过滤条件 copies this way (KHTableCopy(_PageTable, , _GridPrintWhere)).
        Assert.Equal(New Object() {2, 1, 5, 4}, (From r As DataRow In TableDataHelper.KHTableCopy(t, , "Qty <> 3").Rows Select r("Qty")).ToArray())
        Assert.Equal(New Object() {"aa", "ab", "ca", "ac"}, (From r As DataRow In TableDataHelper.KHTableCopy(t, "Name", "Qty <> 3").Rows Select r("Name")).ToArray())
        Assert.Equal("aa", TableDataHelper.KhTableGetFieldValue(t, "Name", "Qty < 3", Nothing))
        ' A given sort orders them.
        Assert.Equal(New Object() {1, 2, 4, 5}, (From r As DataRow In TableDataHelper.KHTableCopy(t, , "Qty <> 3", "Qty").Rows Select r("Qty")).ToArray())
    End Sub

    <Fact>
    Public Sub KHTableCopy_without_arguments_is_a_separate_full_copy()
        Dim t As DataTable = Items()
        Dim copy As DataTable = TableDataHelper.KHTableCopy(t)
        Assert.Equal("Items", copy.TableName)
        Assert.Equal(5, copy.Rows.Count)
        Assert.Equal(DataRowState.Unchanged, copy.Rows(0).RowState)
        copy.Rows(0)("Name") = "changed"
        Assert.Equal("aa", t.Rows(0)("Name"))
        ' A filter that keeps every row, with no sort, is a full copy too.
        Assert.Equal(5, TableDataHelper.KHTableCopy(t, , "Qty>0").Rows.Count)
        Assert.Null(TableDataHelper.KHTableCopy(Nothing))
    End Sub

    <Fact>
    Public Sub KHTableCopy_group_drops_rows_that_repeat_the_previous_group()
        Dim t As DataTable = Items()
        ' Sorted on the group column, as the find dialog asks for its distinct values.
        Dim distinct As DataTable = TableDataHelper.KHTableCopy(t, "Code", Nothing, "Code", "Code")
        Assert.Equal(New Object() {"A", "B", "C"}, (From r As DataRow In distinct.Rows Select r("Code")).ToArray())
        ' Sorted on another column, only neighbours are compared, so A comes back after B.
        Dim byQty As DataTable = TableDataHelper.KHTableCopy(t, "Code", Nothing, "Qty", "Code")
        Assert.Equal(New Object() {"A", "B", "A", "C"}, (From r As DataRow In byQty.Rows Select r("Code")).ToArray())
        ' Group without a field list keeps all columns.
        Assert.Equal(3, TableDataHelper.KHTableCopy(t, Nothing, Nothing, "Code", "Code").Columns.Count)
    End Sub

    <Fact>
    Public Sub Field_values_are_read_by_filter_or_key_and_written_to_first_or_all_matches()
        Dim t As DataTable = Items()
        Assert.Equal("ac", TableDataHelper.KhTableGetFieldValue(t, "Name", "Code='A'", "Qty desc"))
        Assert.Null(TableDataHelper.KhTableGetFieldValue(t, "Name", "Code='Z'", Nothing))
        Assert.Equal("ac,ab,aa", TableDataHelper.KhTableGetFieldValues(t, "Name", "Code='A'", "Name desc"))
        Assert.Equal("", TableDataHelper.KhTableGetFieldValues(t, "Name", "Code='Z'"))

        ' Without filter and sort the primary key is used; no key gives Nothing.
        Assert.Null(TableDataHelper.KhTableGetFieldValue(t, "Code", Nothing, Nothing, "ca"))
        t.PrimaryKey = New DataColumn() {t.Columns("Name")}
        Assert.Equal("C", TableDataHelper.KhTableGetFieldValue(t, "Code", Nothing, Nothing, "ca"))
        t.Rows.Find("ca")("Code") = DBNull.Value
        Assert.Null(TableDataHelper.KhTableGetFieldValue(t, "Code", Nothing, Nothing, "ca"))

        Assert.True(TableDataHelper.KhTableSetFieldValue(t, "Qty", 9, "Code='A'", "Qty", False))
        Assert.Equal("2,9,4,3,5", TableDataHelper.KhTableGetFieldValues(t, "Qty", Nothing, "Name"))
        Assert.True(TableDataHelper.KhTableSetFieldValue(t, "Qty", 7, "Code='A'"))
        Assert.Equal("7,7,7,3,5", TableDataHelper.KhTableGetFieldValues(t, "Qty", Nothing, "Name"))
        Assert.False(TableDataHelper.KhTableSetFieldValue(t, "Qty", 1, "Code='Z'"))
    End Sub

End Class
