' Helpers that build, copy, query and update ADO.NET DataTables from short comma-separated text
' specs. Column lists take the form "name=TypeName" or just "name", and KHTableNew hands its list
' to KHTableAddColumn. The copy, read and write functions all fetch their rows through the private
' KhSelectRows, passing a filter expression and an optional sort. Every member is Shared and no
' state is kept between calls.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32




Imports System.Security.Cryptography

Imports System.Security.Principal

Imports System.Net.Mail

Imports System.Xml.XPath
Imports System.Xml.Serialization


Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.data

Public NotInheritable Class TableDataHelper

    ''' <summary>
    ''' Returns a table with no rows. If the column list is Nothing or empty, the table also has no
    ''' columns, because KHTableAddColumn exits before adding any.
    ''' </summary>
    Public Shared Function KHTableNew(ByVal strTableName As String, ByVal strColumnsName As String) As DataTable
        '函数功能，按输入的字段名创建字段.
        Dim TabTemp As DataTable

        TabTemp = New DataTable(strTableName)

        Call KHTableAddColumn(TabTemp, strColumnsName)

        KHTableNew = TabTemp

    End Function


    ''' <summary>
    ''' tabTemp is ByRef, so when the caller passes Nothing, the new DataTable created below is
    ''' handed back through the caller's variable.
    ''' </summary>
    Public Shared Sub KHTableAddColumn(ByRef tabTemp As System.Data.DataTable, ByVal strColumnsName As String)
        '函数功能，向TabTemp添加字段
        Dim strSplitColumn() As String
        Dim strTempColumn() As String

        Dim Dtcolumn As System.Data.DataColumn

        Dim j As Integer


        If tabTemp Is Nothing Then
            tabTemp = New DataTable()
        End If

        '增加新列
        If strColumnsName = Nothing Then Exit Sub

        ' In VB, = treats Nothing and "" as equal, so the check above exits for both. The pieces
        ' are not trimmed, so "ID, Name" produces a column named " Name" with a leading space.
        strSplitColumn = strColumnsName.Split(",")
        For j = 0 To strSplitColumn.Length - 1
            strTempColumn = strSplitColumn(j).Split("=")

            ' Names already in the table are skipped without a type change, and so is a name
            ' repeated later in the same list. For example, "A=System.Int32,A" gives one Int32
            ' column A.
            If tabTemp.Columns.IndexOf(strTempColumn(0)) = -1 Then
                Dtcolumn = New DataColumn
                If strTempColumn.Length > 1 Then
                    Dtcolumn.ColumnName = strTempColumn(0)
                    ' Type.GetType is called with throwOnError and ignoreCase set, so
                    ' "system.int32" is accepted, while an unresolvable name throws instead of
                    ' leaving the type unset.
                    Dtcolumn.DataType = Type.GetType(strTempColumn(1), True, True)
                Else
                    Dtcolumn.ColumnName = strTempColumn(0)
                    Dtcolumn.DataType = Type.GetType("System.String", True, True)

                End If
                tabTemp.Columns.Add(Dtcolumn)
            End If
        Next
        '已经存在的列不处理
    End Sub
    Public Shared Function KHTableCopy(ByVal tabTemp As System.Data.DataTable, _
                                                Optional ByVal strFields As String = Nothing, _
                                                Optional ByVal strWhere As String = Nothing, _
                                                Optional ByVal strSort As String = Nothing, _
                                                Optional ByVal strGroup As String = Nothing, _
                                                Optional ByVal strTableName As String = Nothing) As DataTable
        ' 函数功能：拷贝TabTemp表到tabReturn中，并根据参数进行一定的处理，然后返回
        ' strFields 将添加的栏位名，空为全部
        ' strWhere 拷贝的数据集合的过滤条件
        ' strSort 拷贝后的排序
        ' strGroup 拷贝后的分组（分组也可实现去掉重复记录功能）
        ' strTableName 输出表名，为空时表名与输入表名相同
        ' 当不输入参数时，函数实现简单的表拷贝动作
        'strFields格式：字段名=输出表中相应的字段名,"
        'strSort格式：字段名 desc，字段名 Asc；组合

        If tabTemp Is Nothing Then Return Nothing

        If strTableName Is Nothing Then
            strTableName = tabTemp.TableName
        End If

        Dim strSplitFields() As String
        Dim strSplitTempFields() As String
        Dim tabReturn As New DataTable
        Dim ColumnTemp As System.Data.DataColumn
        Dim RowsTemp() As DataRow
        Dim RowReturn As System.Data.DataRow
        Dim blRowExists As Boolean
        Dim strGroups() As String
        Dim strLastGroupValues() As String
        Dim i As Integer
        Dim j As Integer

        ' Len returns 0 for Nothing, so omitted and empty arguments take the same path.
        If Len(strFields) = 0 And Len(strGroup) = 0 Then
            '不存在字段和分组参数
            If Len(strWhere) = 0 And Len(strSort) = 0 Then
                tabReturn = tabTemp.Copy()
            Else
                RowsTemp = KhSelectRows(tabTemp, strWhere, strSort)
                '没有筛选记录和排序指标
                If RowsTemp.Length = tabTemp.Rows.Count And Len(strSort) = 0 Then
                    tabReturn = tabTemp.Copy()
                Else
                    ' Clone copies only the schema, and ImportRow then brings each selected row
                    ' over in the selected order.
                    tabReturn = tabTemp.Clone()
                    For i = 0 To RowsTemp.Length - 1
                        tabReturn.ImportRow(RowsTemp(i))
                    Next
                End If
            End If
        Else

            If Len(strFields) > 0 Then
                strSplitFields = strFields.Split(",")

                For i = 0 To strSplitFields.Length - 1

                    ColumnTemp = New DataColumn

                    strSplitTempFields = strSplitFields(i).Split("=")

                    ' The output column takes its type from the source column. If the source name
                    ' is not in tabTemp, Columns(...) returns Nothing and this line throws.
                    ColumnTemp.DataType = tabTemp.Columns(strSplitTempFields(0)).DataType
                    If strSplitTempFields.Length = 1 Then
                        ColumnTemp.Caption = strSplitTempFields(0)
                        ColumnTemp.ColumnName = strSplitTempFields(0)
                    Else
                        ColumnTemp.Caption = strSplitTempFields(0)
                        ColumnTemp.ColumnName = strSplitTempFields(1)
                    End If
                    tabReturn.Columns.Add(ColumnTemp)
                Next
            Else
                tabReturn = tabTemp.Clone()
            End If

            blRowExists = False

            RowsTemp = KhSelectRows(tabTemp, strWhere, strSort)

            If strGroup <> Nothing Then
                strGroups = strGroup.Split(",")
                ReDim strLastGroupValues(strGroups.Length - 1)
            End If

            For i = 0 To RowsTemp.Length - 1

                RowReturn = tabReturn.NewRow

                For j = 0 To tabReturn.Columns.Count - 1
                    ' Each output column is filled from the source column named by its caption, so
                    ' renamed fields still read the right value.
                    RowReturn.Item(j) = RowsTemp(i).Item(tabReturn.Columns(j).Caption)
                Next

                If strGroup = Nothing Then


                    tabReturn.Rows.Add(RowReturn)
                Else


                    ' Any group column whose text value differs from the previous row's reopens
                    ' the group, and only the first row of each group is added. Sorted values A,
                    ' A, B keep rows 1 and 3. Equal values separated by other values start new
                    ' groups, so strSort should order the rows by the group columns.
                    For j = 0 To strGroups.Length - 1
                        If Not (strLastGroupValues(j) = RowsTemp(i).Item(strGroups(j)).ToString) Then
                            blRowExists = False
                            strLastGroupValues(j) = RowsTemp(i).Item(strGroups(j)).ToString
                        End If
                    Next

                    If blRowExists = False Then
                        tabReturn.Rows.Add(RowReturn)
                        blRowExists = True
                    End If

                End If

            Next

        End If

        tabReturn.TableName = strTableName
        ' AcceptChanges leaves every returned row Unchanged, including the rows from the Copy
        ' path.
        tabReturn.AcceptChanges()
        Return tabReturn

    End Function

    ''' <summary>
    ''' If a filter or sort is given, the first selected row is used. Otherwise the row is looked up
    ''' by primary key values, which must be listed in the order of tabTemp.PrimaryKey.
    ''' </summary>
    Public Shared Function KhTableGetFieldValue(ByVal tabTemp As DataTable, ByVal strFieldName As String, ByVal strWhere As String, ByVal strSort As String, ByVal ParamArray strPrimaryKeys() As String) As Object
        ' KhTableGetFieldValue
        ' 函数功能：
        '    返回第一条满足条件的记录中某个字段的值
        '参数说明：
        ' strPrimaryKeys ： 主键的值
        ' strWhere ： 条件表达式
        ' strSort ： 排序表达式

        Dim RowTemp As System.Data.DataRow
        Dim RowsTemp() As System.Data.DataRow

        '如果条件为空则用主键进行查找
        If strWhere <> Nothing Or strSort <> Nothing Then
            RowsTemp = KhSelectRows(tabTemp, strWhere, strSort)
            If RowsTemp.Length > 0 Then
                RowTemp = RowsTemp(0)
            End If
        Else
            If tabTemp.PrimaryKey.Length > 0 Then
                ' The String array goes to Find as its key values. A table without a primary key
                ' skips the lookup, so the result is Nothing.
                RowTemp = tabTemp.Rows.Find(strPrimaryKeys)
            End If
        End If


        ' Nothing is returned for no matching row, no primary key, or a DBNull field.
        If RowTemp IsNot Nothing Then
            If Not (IsDBNull(RowTemp.Item(strFieldName))) Then
                Return RowTemp.Item(strFieldName)
            End If
        End If

        Return Nothing

    End Function
    Public Shared Function KhTableGetFieldValues(ByVal tabTemp As DataTable, ByVal strFieldName As String, _
        Optional ByVal strWhere As String = Nothing, Optional ByVal strSort As String = Nothing) As String

        ' KhTableGetFieldValues
        ' 函数功能：
        '    返回满足条件的第数值
        '参数说明：
        ' strWhere ： 条件表达式
        ' strSort ： 排序表达式

        Dim strResult As String = ""

        Dim rows() As DataRow = KhSelectRows(tabTemp, strWhere, strSort)
        For i As Integer = 0 To rows.Length - 1
            ' The first non-empty value starts the list. Empty values before it are dropped, while
            ' later ones are kept: "", "a", "", "b" gives "a,,b".
            If strResult = "" Then
                strResult = rows(i).Item(strFieldName).ToString
            Else
                strResult = strResult & "," & rows(i).Item(strFieldName).ToString
            End If
        Next

        Return strResult

    End Function
    Public Shared Function KhTableSetFieldValue(ByVal tabTemp As DataTable, ByVal strFieldName As String, ByVal objFieldValue As Object, _
                                                Optional ByVal strWhere As String = Nothing, Optional ByVal strSort As String = Nothing, Optional ByVal blnUpdateAllRow As Boolean = True) As Boolean
        ' KhTablesetFieldValue
        ' 函数功能：
        '    设置满足条件的第一条记录（blnUpdateAllRow=false）或多条（blnUpdateAllRow=true）记录中某个字段的值
        '参数说明：
        ' strWhere ： 条件表达式
        ' strSort ： 排序表达式
        ' blnUpdateAllRow ： 设置所有满足条件的记录，false 表示只设置第一条记录
        '返回值：
        '  true, 至少设置了一条记录

        Dim RowsSet() As System.Data.DataRow

        Dim i As Integer

        RowsSet = KhSelectRows(tabTemp, strWhere, strSort)

        ' No match returns False and changes nothing.
        If RowsSet Is Nothing OrElse RowsSet.Length = 0 Then Return False

        KhTableSetFieldValue = True

        ' IIf returns an Object, which becomes the loop bound under Option Strict Off. With
        ' blnUpdateAllRow False only index 0 is set, which is the first row in strSort order.
        For i = 0 To IIf(blnUpdateAllRow, RowsSet.Length - 1, 0)
            RowsSet(i).Item(strFieldName) = objFieldValue
        Next

    End Function


    ' The rows of tabTemp that strWhere selects, in strSort's order; with no sort, in the table's order
    ' (Mono's Select without a sort orders them by the index it builds on the filter's columns).
    Private Shared Function KhSelectRows(ByVal tabTemp As DataTable, ByVal strWhere As String, ByVal strSort As String) As DataRow()
        If Len(strSort) > 0 Then Return tabTemp.Select(strWhere, strSort)
        ' CurrentRows leaves out deleted rows, and the empty sort keeps the rows in table order.
        Dim view As New DataView(tabTemp, strWhere, "", DataViewRowState.CurrentRows)
        ' When nothing matches, the bound is -1 and the array is empty rather than Nothing, so
        ' callers can check Length directly.
        Dim rows(view.Count - 1) As DataRow
        For i As Integer = 0 To view.Count - 1
            rows(i) = view(i).Row
        Next
        Return rows
    End Function

End Class
