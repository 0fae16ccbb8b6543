' Prepares the report's working table and field lists before a grid report is printed. It filters
' the source table into mPageTable and strips control characters from every field-list setting.
' Each list is then cut down against the list computed before it: select, then print, then total,
' then name; and select, then sort, then statistics, sum and pagination. Results are kept both as
' comma strings (m…) and as split arrays (…A) for the printing code. Next come decimal styles,
' helper and expression columns, an optional row-to-column pivot, statistics rows, empty-row
' removal, padded adjunct columns and a final sort. Moving a step changes which fields survive.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Math
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Data
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports LordeVia.BaseFunction
Imports LordeVia.ExcelFunction
Imports Microsoft.Win32
Imports KHPublicLibrary.PublicString
Imports KHPublicLibrary.PublicExpress
Imports KHPublicLibrary.PublicLogic
Imports KHPublicLibrary.PublicDataTable
Imports KHPublicLibrary.PublicArray
Imports KHDataLibrary.TableDataHelper
Imports KHDataLibrary.LinkedListDataHelper

'****************************************************************************
' 数据表格打印(函数)
'****************************************************************************

Partial Public Class ReportDocument
    Inherits PrintDocument

#Region " 数据表格打印(数据初始化)"

    '******************************************************************************
    ' 函数名称: PrintSetupTable() As Boolean
    ' 功能描述: 表格类打印涉及到频繁的对整个表格的操作,这里统一把数据确定.处理后,
    '           统一生成有条么有顺的表格数据,方便最后打印到纸上
    ' 参    数: 无
    ' 返 回 值: Boolean - 成功:返回真(true)
    ' 创建时间: 2004-09-09
    '******************************************************************************
    #Region " 表格类打印打印(数据初始化)"
    ''' <summary>
    ''' Returns False with a message when no source table is set, before any state is touched;
    ''' otherwise returns True at the end or False from the Catch block. On both the success path
    ''' and the Catch path the wait cursor is set back to the default.
    ''' </summary>
    Public Function PrintSetupTable() As Boolean
        PrintSetupTable = False

        '希望删除为空的列
        Dim bWillDeleteColNull As Boolean
        ' Read once, so every column in the select-field loop is tested against the same value.
        bWillDeleteColNull = GridIsDeleteColNull

        Dim iCol, iCol1, iRow, iRow1, iLen As Integer
        Dim iDec, iPos, iPos2, intPos, index0, pageFieldEqualIndex, strLen As Integer
        Dim idx, idx0, idx1, idx2, idx3, idx4, idx5, idx001, h1, h2 As Integer
        Dim mStr, mStr01, mStr02, strNewCol As String
        Dim strAll, strAllName, strAllSort As String
        Dim arrStr() As String
        Dim aryValues() As String
        Dim aryValues2() As String
        Dim newCol As DataColumn

        Try
            If IsNothing(_PageTable) Then
                System.Windows.Forms.MessageBox.Show("没有设定报表的数据源!", "打印", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            pdlg.Cursor = Cursors.WaitCursor

            '按条件将表拷贝到pageTable中
            pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 1> " & "正在复制表格副本, 删除不符合条件的行......")
            ' All later steps work on mPageTable. Several of them replace it with a new result of
            ' KHTableCopy, so the reference held in mPageTable changes during this function.
            mPageTable = KHTableCopy(_PageTable, , _GridPrintWhere) '按加条件的列名拷贝表

            ' Every later parse and filter uses these m-prefixed copies, never the raw settings
            ' they were read from.
            mGridSelectStyle = KhDeleteControlChar(_GridSelectStyle)
            mGridAdjunctFields = KhDeleteControlChar(GridAdjunctFields)
            mGridPrintFields = KhDeleteControlChar(_GridPrintFields)
            mGridTotalFields = KhDeleteControlChar(_GridTotalFields)
            mGridChineseField = KhDeleteControlChar(_GridChineseField)
            mGridSortFields = KhDeleteControlChar(_GridSortFields)
            mGridPaginationFields = KhDeleteControlChar(_GridPaginationFields)
            mGridStatisticsFields = KhDeleteControlChar(_GridStatisticsFields)
            mGridSumFields = KhDeleteControlChar(IIf(GridIsSumTotal = True OrElse GridIsPageTotal = True, ",", "") & _GridSumFields)
            mGridRowToColFields = KhDeleteControlChar(_GridRowToColFields)
            mGridPrintFields = GridFieldStyleSort(mGridPrintFields)

            '====================================================================
            '  去表格可用字段(排除null值列): GridSelectFields
            '  GridSelectStyle构成的列
            '====================================================================
            pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 2> " & "正在排除表格数据为空的列......")
            ' A column joins mGridSelectFields unless the table has rows, the global flag or its
            ' own IsNoNull style is true, and TableColIsNull reports it empty. Types listed in
            ' cstrDataTypeNameNoPrint are skipped entirely. The IsNoNull style is read from
            ' GridSelectStyle, not from the cleaned mGridSelectStyle.
            mGridSelectFields = "" : With mPageTable
                For iCol = 0 To .Columns.Count - 1
                    ' Both sides are wrapped in commas so only whole names match. With a list
                    ' "A,AB", the name "A" matches only ",A," and never the inside of ",AB,".
                    If ("," & cstrDataTypeNameNoPrint & ",").IndexOf("," & .Columns(iCol).DataType.Name & ",") < 0 Then
                        If .Rows.Count > 0 Then
                            If bWillDeleteColNull = True _
                            OrElse GetSelectStyle(.Columns(iCol).ColumnName & ".IsNoNull", GridSelectStyle, "False").ToLower = "true" Then
                                If TableColIsNull(mPageTable, iCol) = False Then
                                    mGridSelectFields = mGridSelectFields + IIf(Len(mGridSelectFields) = 0, "", ",") & .Columns(iCol).ColumnName
                                End If
                            Else
                                '强制加入可用列
                                mGridSelectFields = mGridSelectFields + IIf(Len(mGridSelectFields) = 0, "", ",") & .Columns(iCol).ColumnName
                            End If
                        Else
                            '强制加入可用列
                            mGridSelectFields = mGridSelectFields + IIf(Len(mGridSelectFields) = 0, "", ",") & .Columns(iCol).ColumnName
                        End If

                        '清除字段的默认值
                        .Columns(iCol).DefaultValue = Nothing
                        ' An explicit "<column>.Dec" style wins and is stored as FieldDec. A value
                        ' of -1 or less, or no style at all, falls through to deriving the
                        ' decimals from the data.
                        iDec = CInt(GetSelectStyle(.Columns(iCol).ColumnName & ".Dec", mGridSelectStyle, "-1"))
                        If iDec >= 0 Then
                            mGridSelectStyle = mGridSelectStyle & "," & .Columns(iCol).ColumnName & ".FieldDec=" & CStr(iDec)
                        Else
                            ' Decimals are derived only when there are rows and the type is in the
                            ' number list. Integer types keep 0; other number types take their
                            ' value from the text of the first row that contains a dot.
                            If .Rows.Count > 0 Then
                                If ("," & cstrDataTypeNameNumber & ",").IndexOf("," & .Columns(iCol).DataType.Name & ",") >= 0 Then
                                    iDec = 0
                                    If ("," & cstrDataTypeNameInteger & ",").IndexOf("," & .Columns(iCol).DataType.Name & ",") < 0 Then

                                        ' Rows without a dot, such as "5", are passed over. If no
                                        ' row has a dot, iDec stays 0.
                                        For iRow = 0 To .Rows.Count - 1
                                            mStr = .Rows(iRow).Item(iCol).ToString
                                            If mStr.IndexOf(".") >= 0 Then
                                                ' Digits after the dot: "12.345" has its dot at
                                                ' index 2 and length 6, so 6 - 2 - 1 = 3.
                                                iDec = Len(mStr) - mStr.IndexOf(".") - 1
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' A FieldDec entry is appended for every number column with
                                    ' rows, even when the derived value is 0.
                                    mGridSelectStyle = mGridSelectStyle & "," & .Columns(iCol).ColumnName & ".FieldDec=" & CStr(iDec)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
            '====================================================================
            ' 去各计算列(NewFieldCode=列名 Expressions=计算过程(表达式)) 注意:可能嵌套
            '====================================================================
            pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 3> " & "正在添加序号,排序项目,合计性质等处理标志字段......")
            KHTableAddColumn(mPageTable, "序号=System.String" & ",B排序项目=System.String" & ",C合计性质=System.String")
            ' The alignment entry for the serial column is put in front so it precedes any other
            ' style entries.
            mGridSelectStyle = "序号.Align=居中," & mGridSelectStyle
            index0 = 0
            ' Each pass finds the next "NewFieldCode=" entry. index0 then moves past the match so
            ' the same entry is not found twice, and the loop ends when IndexOf returns -1.
            Do While True
                index0 = mGridSelectStyle.IndexOf("NewFieldCode=", index0)
                If index0 >= 0 Then
                    ' The count 1 asks KhSubstr for the first item. Without a count it would return
                    ' the "next" item of its process-wide counter.
                    KhSubstr(mGridSelectStyle.Substring(index0), ",", mStr01, 1)
                    ' The prefix is stripped, leaving the new column name: "NewFieldCode=Amt2"
                    ' becomes "Amt2".
                    mStr01 = mStr01.Substring(Len("NewFieldCode="))
                    ' Only calculated columns that are named in the print list are created. Each
                    ' gets a Decimal column whose DataColumn.Expression comes from the
                    ' "<name>.Expressions" style, so its values are computed by the DataTable. An
                    ' invalid expression throws into the Catch block.
                    If ("," & mGridPrintFields & ",").IndexOf("," & mStr01 & ",") >= 0 Then
                        KHTableAddColumn(mPageTable, mStr01 & "=System.Decimal")
                        mPageTable.Columns(mStr01).Expression = GetSelectStyle(mStr01 & ".Expressions", mGridSelectStyle, "")
                        '====================================================================
                        ' 去其它可用字段(排除null值列): GridSelectFields
                        '====================================================================
                        mGridSelectFields = mGridSelectFields + IIf(Len(mGridSelectFields) = 0, "", ",") & mStr01
                    End If
                Else
                    Exit Do
                End If
                index0 = index0 + Len("NewFieldCode=")
            Loop
            '====================================================================
            ' 去GridPrintFields(序号 + 指定字段(不空)):GridSelectFields
            '====================================================================
            pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 4> " & "正在处理各种字段列串数据......")

            ' The print list is reduced to fields in the select list, then to GridCanPrintFields
            ' when that setting is given. The order of the two filters does not change the result,
            ' because each one only removes fields.
            If Len(mGridPrintFields) > 0 Then
                '打印字段和可打印字段都不为空
                mGridPrintFields = DeleteSubstrNotInParent(mGridPrintFields, mGridSelectFields, Nothing, False)
            End If
            If Len(GridCanPrintFields) > 0 Then
                '打印字段和可打印字段都不为空
                mGridPrintFields = DeleteSubstrNotInParent(mGridPrintFields, GridCanPrintFields, Nothing, False)
            End If

            ' When both lists are empty, every select field is printed.
            If Len(mGridPrintFields) = 0 And Len(GridCanPrintFields) = 0 Then mGridPrintFields = mGridSelectFields
            If Len(mGridPrintFields) > 0 Then
                ' 序号 is added only after filtering, because that column was created after the
                ' select list was built and would otherwise be filtered out.
                If GridIsRowAutoNumber = True Then mGridPrintFields = "序号" & "," & mGridPrintFields
                ' When mGridPrintFields is empty, GridPrintFieldA is not reassigned here.
                GridPrintFieldA = mGridPrintFields.Split(New Char() {","c})
            End If

            '====================================================================
            ' 去GridTotalField(GridPrintFields)
            '====================================================================
            mGridTotalFields = DeleteSubstrNotInParent(mGridTotalFields, mGridPrintFields, Nothing, False)
            ' Only fields that are still printed can be totalled.
            If Len(mGridTotalFields) > 0 Then
                GridTotalFieldA = mGridTotalFields.Split(New Char() {","c})
            End If

            '====================================================================
            ' 去:GridChineseField(GridTotalFields)
            '====================================================================
            '从中文字段名删除不在合计字段字符串中中的
            mGridChineseField = DeleteSubstrNotInParent(mGridChineseField, mGridTotalFields, Nothing, False)
            ' The name field must be a total field. If several remain, only the first is kept:
            ' "名称,金额" becomes "名称".
            If Len(mGridChineseField) > 0 Then

                If mGridChineseField.Split(New Char() {","c}).Length > 1 Then
                    mGridChineseField = mGridChineseField.Split(New Char() {","c})(0)
                End If

            End If
            '====================================================================
            ' 去GridRowToColFields(GridPrintFields.Split(","))
            '====================================================================
            If Len(mGridRowToColFields) > 0 Then
                ' The list is read as pairs of source field and value field. A pair survives only
                ' if its value field is a total field, and then the source field is removed from
                ' the select and print lists because its values become column names. For example,
                ' "部门,金额,科目,数量" with only 金额 totalled keeps "部门,金额". An odd count, or a missing
                ' total or print array, clears the whole list.
                GridRowToColFieldA = mGridRowToColFields.Split(New Char() {","c})
                If GridRowToColFieldA.Length Mod 2 = 0 _
                AndAlso Not GridTotalFieldA Is Nothing _
                AndAlso Not GridPrintFieldA Is Nothing Then
                    mGridRowToColFields = ""
                    For iCol = 0 To GridRowToColFieldA.Length - 1 Step 2
                        If KHArrayIndexof(GridTotalFieldA, GridRowToColFieldA(iCol + 1)) >= 0 Then
                            mGridRowToColFields = mGridRowToColFields & IIf(Len(mGridRowToColFields) = 0, "", ",") _
                                & GridRowToColFieldA(iCol) & "," & GridRowToColFieldA(iCol + 1)
                            mGridSelectFields = DeleteSubstr(GridRowToColFieldA(iCol), mGridSelectFields)
                            mGridPrintFields = DeleteSubstr(GridRowToColFieldA(iCol), mGridPrintFields)
                        End If
                    Next
                    ' Both arrays are rebuilt from the strings edited in the pair loop.
                    If Len(mGridPrintFields) > 0 Then
                        GridPrintFieldA = mGridPrintFields.Split(New Char() {","c})
                    End If
                    If Len(mGridRowToColFields) > 0 Then
                        GridRowToColFieldA = mGridRowToColFields.Split(New Char() {","c})
                    End If
                Else
                    mGridRowToColFields = ""
                End If
            End If
            '====================================================================
            ' 去: GridSortFields(GridSelectFields)
            '====================================================================
            '去掉(不可用的)排序字段
            mGridSortFields = DeleteSubstrNotInParent(mGridSortFields, mGridSelectFields, Nothing, True)
            If Len(mGridSortFields) > 0 Then
                GridSortFieldA = mGridSortFields.Split(New Char() {","c})
            End If
            '====================================================================
            ' 去: GridStatisticsFields(GridSortFields)
            '====================================================================
            mGridStatisticsFields = DeleteSubstrNotInParent(mGridStatisticsFields, mGridSortFields, Nothing, False)
            ' Statistics keys are kept only if they are also sort fields.
            If Len(mGridStatisticsFields) > 0 Then
                GridStatisticsFieldA = mGridStatisticsFields.Split(New Char() {","c})
            End If
            '====================================================================
            ' 去: GridSumFields(GridSortFields)
            '====================================================================
            If Len(mGridSumFields) > 0 Then
                mGridSumFields = IIf(Left(mGridSumFields, 1) = ",", ",", "") & DeleteSubstrNotInParent(mGridSumFields, mGridSortFields, Nothing, False)
                If mGridSumFields = "," Then
                    GridSumFieldA = "".Split(New Char() {","c})
                Else
                    GridSumFieldA = mGridSumFields.Split(New Char() {","c})
                End If
                ReDim GridSumFieldPosA(GridSumFieldA.Length - 1)
                ReDim GridSumFieldLenA(GridSumFieldA.Length - 1)
                ' Each item is read as "Field:Pos:Len". "A:3" gives Pos 3 and Len 100, and
                ' "B:0:-2" gives Pos 1 and Len 0. Val turns non-numeric text into 0, so such a Pos
                ' becomes 1.
                For iCol = 0 To GridSumFieldA.Length - 1
                    arrStr = GridSumFieldA(iCol).Split(New Char() {":"c})
                    GridSumFieldA(iCol) = arrStr(0)
                    If arrStr.Length > 1 Then
                        GridSumFieldPosA(iCol) = Max(Val(arrStr(1)), 1)
                    Else
                        GridSumFieldPosA(iCol) = 1
                    End If
                    If arrStr.Length > 2 Then
                        GridSumFieldLenA(iCol) = Max(Val(arrStr(2)), 0)
                    Else
                        GridSumFieldLenA(iCol) = 100
                    End If
                Next iCol
            End If

            '====================================================================
            ' 去: 分页字段 GridPaginationFields
            '====================================================================
            mGridPaginationFields = DeleteSubstrNotInParent(mGridPaginationFields, mGridSortFields, mGridSelectFields, False)
            ' Items are read as "Field:Pos:Len=Name". They are filtered against the sort fields,
            ' with the select list passed as the third argument.
            If Len(mGridPaginationFields) > 0 Then
                GridPaginationFieldA = mGridPaginationFields.Split(New Char() {","c})
                ReDim GridPaginationFieldPosA(GridPaginationFieldA.Length - 1)
                ReDim GridPaginationFieldLenA(GridPaginationFieldA.Length - 1)
                ReDim GridPaginationFieldNameA(GridPaginationFieldA.Length - 1)
                For iCol = 0 To GridPaginationFieldA.Length - 1
                    '读取分页字段的分页名称
                    pageFieldEqualIndex = GridPaginationFieldA(iCol).IndexOf("=")
                    If pageFieldEqualIndex >= 0 Then
                        '获取分页显示名称
                        If pageFieldEqualIndex < GridPaginationFieldA(iCol).Length - 1 Then
                            ' The display name is the text after the first "=". "部门:1:4=部门名称"
                            ' gives the name 部门名称 and leaves "部门:1:4" to be parsed next. A
                            ' trailing "=" gives an empty name.
                            GridPaginationFieldNameA(iCol) = GridPaginationFieldA(iCol).Substring(pageFieldEqualIndex + 1)
                        Else
                            GridPaginationFieldNameA(iCol) = ""
                        End If
                        '获取分页字段本身
                        GridPaginationFieldA(iCol) = GridPaginationFieldA(iCol).Substring(0, pageFieldEqualIndex)
                    Else
                        GridPaginationFieldNameA(iCol) = ""
                    End If

                    arrStr = GridPaginationFieldA(iCol).Split(New Char() {":"c})
                    GridPaginationFieldA(iCol) = arrStr(0)
                    If arrStr.Length > 1 Then
                        GridPaginationFieldPosA(iCol) = Max(Val(arrStr(1)), 1)
                    Else
                        GridPaginationFieldPosA(iCol) = 1
                    End If
                    If arrStr.Length > 2 Then
                        GridPaginationFieldLenA(iCol) = Max(Val(arrStr(2)), 0)
                    Else
                        GridPaginationFieldLenA(iCol) = 100
                    End If
                    ' A paginated field that is also printed is removed from the print list only
                    ' when it uses the whole value, meaning Pos 1 and Len 100, the defaults. Its
                    ' display-name column is removed with it. A field such as "部门:1:4" stays
                    ' printed.
                    If KHArrayIndexof(GridPrintFieldA, GridPaginationFieldA(iCol)) >= 0 Then
                        '当分页字段同时在可打印字段中存在时进行分页
                        If GridPaginationFieldPosA(iCol) = 1 And GridPaginationFieldLenA(iCol) = 100 Then
                            mGridPrintFields = DeleteSubstr(GridPaginationFieldA(iCol), mGridPrintFields)
                            If Len(GridPaginationFieldNameA(iCol)) > 0 Then
                                mGridPrintFields = DeleteSubstr(GridPaginationFieldNameA(iCol), mGridPrintFields)
                            End If
                        End If
                    End If
                Next iCol
                ' The array is rebuilt so it matches the removals above.
                If Len(mGridPrintFields) > 0 Then GridPrintFieldA = mGridPrintFields.Split(New Char() {","c})
            End If
            '====================================================================
            ' 对所有字符串表(mGridPrintFields + "," + mGridSortFields + "," + mGridRowToColFields)中包含的
            ' 时间型(datetime)的日期时间,如果(GridSelectStyle("列名.IsTime")参数是False的话)只留下日期部分
            '====================================================================
            mStr01 = mGridPrintFields & "," & mGridSortFields & "," & mGridRowToColFields
            ' The type name must equal cstrDataTypeNameDataTime exactly. Only columns named in the
            ' print, sort or pivot lists are touched, and only when their IsTime style is not
            ' "true".
            With mPageTable
                For iCol = 0 To .Columns.Count - 1
                    If .Columns(iCol).DataType.Name = cstrDataTypeNameDataTime _
                    AndAlso ("," & mStr01 & ",").IndexOf("," & .Columns(iCol).ColumnName & ",") >= 0 Then
                        If GetSelectStyle(.Columns(iCol).ColumnName & ".IsTime", mGridSelectStyle, "False").ToLower = "true" Then
                            '带时间时保留时间部分
                        Else
                            For iRow = 0 To .Rows.Count - 1
                                ' Each value's text is cut at its first space and written back to
                                ' the cell, so text of the form "D T" becomes "D". Text without a
                                ' space is left as it is.
                                iPos = .Rows(iRow).Item(iCol).ToString.IndexOf(" ")
                                If iPos >= 0 Then
                                    .Rows(iRow).Item(iCol) = .Rows(iRow).Item(iCol).ToString.Substring(0, iPos)
                                End If
                            Next iRow
                        End If
                    End If
                Next iCol
            End With
            '====================================================================
            ' 行转列(行转列时产生的新观测列)
            '====================================================================
            If Len(mGridRowToColFields) > 0 Then
                ' The pivot runs only when there are rows, so an empty table keeps its print list
                ' unchanged.
                If mPageTable.Rows.Count > 0 Then
                    pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 5> " & "正在按(" & mGridStatisticsFields & ")关键字段组重组行转列数据........")
                    aryValues = New String() {}
                    aryValues2 = New String() {}
                    If Len(RowToColValues) > 0 Then aryValues = RowToColValues.Split(New Char() {";"c})

                    idx = 0  '指标输出位置(-1:不输出 0:输出在物体列之前 n:输出在指定列之后)
                    With mPageTable
                        ' strAllName collects every pivot column name across all pairs to keep
                        ' them unique. strAllSort records, with a "左" marker, each value field
                        ' whose pair has finished.
                        strAllName = ","    '保存所有列名字符串(避免重复)
                        '升降序确定字符串数组
                        strAllSort = ","    '保存所有排序字符串(避免重复)
                        For iCol = 0 To GridRowToColFieldA.Length - 1 Step 2
                            ' Prefix for the new column names: the value field's ".Group" style,
                            ' else its own style entry, else the field name itself.
                            mStr02 = GetSelectStyle(GridRowToColFieldA(iCol + 1) & ".Group", mGridSelectStyle, GetSelectStyle(GridRowToColFieldA(iCol + 1), mGridSelectStyle, GridRowToColFieldA(iCol + 1)))
                            strAll = ","  '保存所有列名字符串(避免重复)
                            For iRow = 0 To .Rows.Count - 1
                                ' Only rows whose value field is non-zero by Val create or fill a
                                ' column. Zero or blank values add nothing.
                                If Val(.Rows(iRow).Item(GridRowToColFieldA(iCol + 1)).ToString) <> 0 Then
                                    mStr01 = .Rows(iRow).Item(GridRowToColFieldA(iCol)).ToString
                                    If mStr01 = "" Then
                                        ' An empty source value is named "<source label>(空)", so
                                        ' it still yields a valid column.
                                        mStr01 = GetSelectStyle(GridRowToColFieldA(iCol), mGridSelectStyle, GridRowToColFieldA(iCol)) & "(" & "空" & ")"
                                    End If
                                    ' The new name is prefix plus source value: prefix "金额" with
                                    ' value "销售" gives "金额销售".
                                    mStr01 = mStr02 + mStr01

                                    '判断新列是否存在
                                    '在不存在时生成,否则取得新列名
                                    ' strAll holds "name=column" for this pair, so a name renamed
                                    ' on a clash is found again under the name it came from.
                                    If strAll.IndexOf("," & mStr01 & "=") < 0 Then
                                        '生成列名,查找一个不重名的列
                                        idx001 = 0
                                        strNewCol = mStr01
                                        Do
                                            ' If the name is already used by any pair, a counter
                                            ' is appended to the already extended name: "金额销售"
                                            ' becomes "金额销售1", then "金额销售12".
                                            If strAllName.IndexOf("," & mStr01 & ",") < 0 Then
                                                Exit Do
                                            End If
                                            idx001 = idx001 + 1
                                            mStr01 = mStr01 & idx001.ToString
                                        Loop
                                        strAll = strAll + strNewCol & "=" & mStr01 & ","
                                        strAllName = strAllName + mStr01 & ","
                                        newCol = New DataColumn
                                        ' The new column copies the value field's type, found
                                        ' again from its full type name.
                                        newCol.DataType = System.Type.GetType(.Columns(GridRowToColFieldA(iCol + 1)).DataType.FullName)
                                        newCol.ColumnName = mStr01
                                        .Columns.Add(newCol)
                                        ' The new column inherits the value field's IsFormat and
                                        ' FieldDec, and records its group prefix for the printing
                                        ' code.
                                        mGridSelectStyle = mGridSelectStyle & "," & mStr01 & ".IsFormat=" & GetSelectStyle(GridRowToColFieldA(iCol + 1) & ".IsFormat", mGridSelectStyle, "False")
                                        mGridSelectStyle = mGridSelectStyle & "," & mStr01 & ".FieldDec=" & GetSelectStyle(GridRowToColFieldA(iCol + 1) & ".FieldDec", mGridSelectStyle, "-1")
                                        mGridSelectStyle = mGridSelectStyle & "," & mStr01 & ".Group=" & mStr02

                                        '在确定新行位置
                                        ReDim Preserve GridPrintFieldA(GridPrintFieldA.Length)
                                        ' The array has just grown by one empty slot. If the value
                                        ' field is not printed, the new column takes that last
                                        ' slot. Otherwise, within a pair each new column is
                                        ' inserted at the value field's current index, which
                                        ' pushes the value field right: [序号, 金额] becomes [序号, A,
                                        ' 金额], then [序号, A, B, 金额]. Once the value field is marked
                                        ' in strAllSort, later pairs insert after it.
                                        iPos2 = KHArrayIndexof(GridPrintFieldA, GridRowToColFieldA(iCol + 1))
                                        If iPos2 < 0 Then
                                            GridPrintFieldA(GridPrintFieldA.Length - 1) = mStr01
                                        Else
                                            If strAllSort.IndexOf("," & GridRowToColFieldA(iCol + 1) & "左") < 0 Then
                                                idx = iPos2
                                            Else
                                                idx = iPos2 + 1
                                            End If
                                            ' Elements shift right from the end down to idx + 1,
                                            ' filling the empty slot so that position idx is free.
                                            For iLen = GridPrintFieldA.Length - 1 To idx + 1 Step -1
                                                GridPrintFieldA(iLen) = GridPrintFieldA(iLen - 1)
                                            Next
                                            GridPrintFieldA(idx) = mStr01
                                        End If

                                        ' Every pivot column also becomes a total field, in both
                                        ' the array and the string, so the statistics step sums
                                        ' it.
                                        ReDim Preserve GridTotalFieldA(GridTotalFieldA.Length)
                                        GridTotalFieldA(GridTotalFieldA.Length - 1) = mStr01
                                        mGridTotalFields = mGridTotalFields & IIf(Len(mGridTotalFields) = 0, "", ",") & mStr01
                                        strNewCol = mStr01
                                    Else
                                        ' A value seen before reuses its final name. With strAll
                                        ' ",金额销售=金额销售1,", the skip of Len + 2 passes the comma and
                                        ' the "=", and strNewCol becomes "金额销售1".
                                        intPos = strAll.IndexOf("," & mStr01 & "=")
                                        ' The count 1 asks for the first item, as in the NewFieldCode step.
                                        KhSubstr(strAll.Substring(intPos + Len(mStr01) + 2), ",", strNewCol, 1)
                                    End If

                                    ' Each row fills only the pivot column for its own source
                                    ' value. The other pivot columns in that row are left as they
                                    ' are.
                                    .Rows(iRow).Item(strNewCol) = .Rows(iRow).Item(GridRowToColFieldA(iCol + 1))
                                End If
                            Next iRow
                            ' The marker is added after the row loop, so every new column in this
                            ' pair is placed before the value field.
                            If strAllSort.IndexOf("," & GridRowToColFieldA(iCol + 1) & "左") < 0 Then
                                strAllSort = strAllSort + GridRowToColFieldA(iCol + 1) + "左" + ","
                            End If

                            ' idx0 and idx1 are the first and last positions in the print array of
                            ' columns made by this pair. A match on "=name," in strAll finds final
                            ' names, not the names they were renamed from.
                            idx0 = -1
                            idx1 = -1
                            For iLen = 0 To GridPrintFieldA.Length - 1
                                '如果新列可打印
                                If strAll.IndexOf("=" & GridPrintFieldA(iLen) & ",") >= 0 Then
                                    idx0 = iLen
                                    Exit For
                                End If
                            Next iLen
                            For iLen = GridPrintFieldA.Length - 1 To 0 Step -1
                                '如果新列可打印
                                If strAll.IndexOf("=" & GridPrintFieldA(iLen) & ",") >= 0 Then
                                    idx1 = iLen
                                    Exit For
                                End If
                            Next iLen
                            ' The block is sorted only when this pair produced at least two
                            ' printed columns.
                            If 0 <= idx0 And idx0 < idx1 Then
                                ' Looks for the RowToColValues group that starts with
                                ' "SourceField:". If none is found, idx2 ends at aryValues.Length
                                ' and the else branch falls back to Array.Sort with the default
                                ' string comparer.
                                For idx2 = 0 To aryValues.Length - 1
                                    If Len(aryValues(idx2)) > Len(GridRowToColFieldA(iCol)) + 1 _
                                    AndAlso aryValues(idx2).Substring(0, Len(GridRowToColFieldA(iCol)) + 1) = GridRowToColFieldA(iCol) & ":" Then
                                        Exit For
                                    End If
                                Next idx2
                                If idx2 <= aryValues.Length - 1 Then
                                    aryValues2 = aryValues(idx2).Substring(Len(GridRowToColFieldA(iCol)) + 1).Split(New Char() {","c})
                                    For idx3 = idx0 To idx1
                                        For idx4 = idx3 + 1 To idx1
                                            ' This is an exchange sort over idx0..idx1. Each name,
                                            ' with the group prefix cut off, is ranked by the
                                            ' first listed value it starts with; a name that
                                            ' matches nothing ranks 1000 and goes last. Equal
                                            ' ranks are ordered by string comparison. With the
                                            ' list "一,二", "金额二x" ranks 1 and "金额一y" ranks 0, so
                                            ' they are swapped.
                                            h1 = 1000
                                            h2 = 1000
                                            For idx5 = 0 To aryValues2.Length - 1
                                                If Len(GridPrintFieldA(idx3).Substring(Len(mStr02))) >= Len(aryValues2(idx5)) AndAlso GridPrintFieldA(idx3).Substring(Len(mStr02)).Substring(0, Len(aryValues2(idx5))) = aryValues2(idx5) Then
                                                    h1 = idx5
                                                    Exit For
                                                End If
                                            Next
                                            For idx5 = 0 To aryValues2.Length - 1
                                                If Len(GridPrintFieldA(idx4).Substring(Len(mStr02))) >= Len(aryValues2(idx5)) AndAlso GridPrintFieldA(idx4).Substring(Len(mStr02)).Substring(0, Len(aryValues2(idx5))) = aryValues2(idx5) Then
                                                    h2 = idx5
                                                    Exit For
                                                End If
                                            Next
                                            If h1 > h2 Or (h1 = h2 And GridPrintFieldA(idx3) > GridPrintFieldA(idx4)) Then
                                                mStr01 = GridPrintFieldA(idx3)
                                                GridPrintFieldA(idx3) = GridPrintFieldA(idx4)
                                                GridPrintFieldA(idx4) = mStr01
                                            End If
                                        Next
                                    Next
                                Else
                                    Array.Sort(GridPrintFieldA, idx0, idx1 - idx0 + 1)
                                End If
                            End If
                        Next iCol
                        ' Commits the pivot cell writes before the print string is rebuilt and the
                        ' statistics copy is made.
                        .AcceptChanges()
                    End With
                    '按行转列组数组确定出现位置(互相交错法)
                    mGridPrintFields = ""
                    ' The print string is rebuilt from the array so it reflects the pivot
                    ' insertions and ordering.
                    For iCol = 0 To GridPrintFieldA.Length - 1
                        mGridPrintFields = mGridPrintFields & IIf(Len(mGridPrintFields) = 0, "", ",") & GridPrintFieldA(iCol)
                    Next iCol
                End If
            End If

            '====================================================================
            ' 添加: 合计标志(_GridTotalFields是否存在效合数据列)
            '====================================================================
            If Len(mGridTotalFields) > 0 Then
                ' One accumulator slot per total field, reused for each group in the statistics
                ' loop.
                ReDim GridTotalFieldNumberA(GridTotalFieldA.Length - 1)
            End If
            If Len(mGridPrintFields) > 0 Then
                If Not GridPrintFieldA Is Nothing Then
                    GridTotalFieldName = ""
                    With mPageTable
                        ' GridTotalFieldName is the first printed column whose type name is in
                        ' cstrDataTypeNameString. If none matches, it stays "".
                        For iCol = 0 To GridPrintFieldA.Length - 1
                            '查找名称列的列名,主要是对单位名称的查找,方便汇总时标识
                            If ("," & cstrDataTypeNameString & ",").IndexOf("," & .Columns(GridPrintFieldA(iCol)).DataType.Name & ",") >= 0 Then
                                GridTotalFieldName = .Columns(GridPrintFieldA(iCol)).ColumnName
                                Exit For
                            End If
                        Next iCol
                    End With
                End If
            End If

            '====================================================================
            ' 统计行(GridStatisticsFields)
            '====================================================================
            If Len(mGridTotalFields) > 0 _
            AndAlso Len(mGridStatisticsFields) > 0 _
            AndAlso mPageTable.Rows.Count > 0 Then
                '按(GridStatisticsFields)关键字段组产生统计行
                pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 6> " & "正在按(" & mGridStatisticsFields & ")关键字段组产生统计行........")

                ' The grouping loop below merges only adjacent rows with equal keys, so it depends
                ' on this copy, called with the statistics fields, putting equal keys together.
                mPageTable = KHTableCopy(mPageTable, , , mGridStatisticsFields)

                With mPageTable
                    iRow = 0
                    ' For each run of rows with the same joined key, every total field is summed
                    ' with Val. The sums are written into the first row of the run, which is
                    ' marked "1统计项". Three rows keyed A with 金额 2, 3 and 5 leave one row with 10.
                    Do While iRow <= .Rows.Count - 1
                        iRow1 = iRow
                        mStr01 = JoinFieldValue(.Rows(iRow1), GridStatisticsFieldA)
                        For iCol = 0 To GridTotalFieldNumberA.Length - 1
                            GridTotalFieldNumberA(iCol) = 0
                        Next iCol
                        ' The first row of a run always matches its own key, so iRow advances at
                        ' least once per outer pass and the loop ends.
                        Do While iRow <= .Rows.Count - 1 AndAlso JoinFieldValue(.Rows(iRow), GridStatisticsFieldA) = mStr01
                            For iCol = 0 To GridTotalFieldNumberA.Length - 1
                                GridTotalFieldNumberA(iCol) = GridTotalFieldNumberA(iCol) + Val(.Rows(iRow).Item(GridTotalFieldA(iCol)).ToString)
                            Next iCol
                            iRow = iRow + 1
                        Loop
                        .Rows(iRow1).Item("C合计性质") = "1统计项"
                        For iCol = 0 To GridTotalFieldNumberA.Length - 1
                            .Rows(iRow1).Item(GridTotalFieldA(iCol)) = GridTotalFieldNumberA(iCol)
                        Next iCol
                    Loop
                    .AcceptChanges()
                End With
                ' Only the marked first rows are kept, so every group collapses to one statistics
                ' row.
                mPageTable = KHTableCopy(mPageTable, , "C合计性质='1统计项'")
            Else
                With mPageTable
                    For iRow = 0 To .Rows.Count - 1
                        ' Without statistics, every row is marked as a detail row.
                        .Rows(iRow).Item("C合计性质") = "0明细项"
                    Next iRow
                    .AcceptChanges()
                End With
            End If

            '====================================================================
            ' 删除可打印字段为全空的行
            '====================================================================
            If GridIsDeleteRowNull = True Then
                pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 7> " & "正在删除数据为空的行......")
                ' Emptiness is judged on the total fields when there are any, otherwise on the
                ' printed fields.
                If Len(mGridTotalFields) > 0 Then
                    mStr01 = TableRowIsNullWhere(mPageTable, GridTotalFieldA)
                Else
                    mStr01 = TableRowIsNullWhere(mPageTable, GridPrintFieldA)
                End If
                ' Select is checked first, so the table is copied only when at least one row
                ' matches the empty-row condition.
                If mPageTable.Select(mStr01).Length > 0 Then
                    mPageTable = KHTableCopy(mPageTable, , "not (" & mStr01 & ")")
                End If
            End If

            '====================================================================
            ' 添加: 附加字符串
            '====================================================================
            If Len(mGridAdjunctFields) > 0 Then
                ' Items are read as "Name:Width". The loop reads at most 101 items and stops when
                ' KhSubstr returns False for the next item number.
                pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 8> " & "正在添加附加字段........")

                With mPageTable
                    For iCol = 0 To 100
                        If Not KhSubstr(mGridAdjunctFields, ",", mStr01, iCol + 1) Then Exit For
                        If mStr01.Trim.Length > 0 Then
                            arrStr = mStr01.Split(New Char() {":"c})
                            If arrStr(0).Length > 0 Then
                                ' Only one- or two-part items are used. The width is the given
                                ' number, or the name's length when it is missing or Val gives 0.
                                If arrStr.Length = 1 OrElse arrStr.Length = 2 Then
                                    If arrStr.Length = 1 Then
                                        strLen = arrStr(0).Length
                                    Else
                                        If Val(arrStr(1)) = 0 Then
                                            strLen = arrStr(0).Length
                                        Else
                                            strLen = CInt(arrStr(1))
                                        End If
                                    End If
                                    If Len(arrStr(0)) > 0 Then
                                        For iCol1 = 0 To 100
                                            ' Clashing names get a counter appended to the already
                                            ' extended name, "X" to "X1" to "X12". The check uses
                                            ' the unpadded name and the padded one, the column's.
                                            If .Columns.IndexOf(arrStr(0)) < 0 AndAlso .Columns.IndexOf(arrStr(0).PadLeft(strLen)) < 0 Then Exit For
                                            arrStr(0) = arrStr(0) & (iCol1 + 1).ToString
                                        Next
                                        newCol = New DataColumn
                                        newCol.DataType = System.Type.GetType("System.String")
                                        ' The name is left-padded with spaces to the width: "备注:8"
                                        ' gives six spaces followed by 备注. A name already as long
                                        ' as the width stays unchanged.
                                        newCol.ColumnName = arrStr(0).PadLeft(strLen)
                                        .Columns.Add(newCol)
                                        ReDim Preserve GridPrintFieldA(GridPrintFieldA.Length)
                                        ' Adjunct columns are string columns appended at the end
                                        ' of the print array and the print string.
                                        GridPrintFieldA(GridPrintFieldA.Length - 1) = arrStr(0).PadLeft(strLen)
                                        mGridPrintFields = mGridPrintFields & IIf(Len(mGridPrintFields) = 0, "", ",") _
                                                            & arrStr(0).PadLeft(strLen)
                                    End If
                                End If
                            End If
                        End If
                    Next iCol
                End With

            End If
            '====================================================================
            ' 去排序后表
            '====================================================================
            If Len(mGridSortFields) > 0 Then
                pdlg.Text = KHShared.KhShowDebugString(_ReportName & "--" & "打印预览", _ReportName & "--" & "打印预览" & ": 8> " & "正在按(" & mGridSortFields & ")关键字段组排序......")

                ' The final sort copy runs last, so rows added or kept by the steps above reach
                ' the printing code in sort order.
                mPageTable = KHTableCopy(mPageTable, , , mGridSortFields)

            End If
            '=================================================================================

            pdlg.Cursor = Cursors.Default
            Return True
        Catch Ex As Exception
            ' When an exception is caught, mPageTable and the shared arrays keep whatever state
            ' the failing step had reached. The message shows the exception text and stack trace,
            ' and the function returns False.
            pdlg.Cursor = Cursors.Default
            System.Windows.Forms.MessageBox.Show("打印数据初始化发生错误,错误信息:" & Ex.Message & vbLf & Ex.StackTrace, "打印", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

    End Function
    #End Region
#End Region

End Class

'*******************************************************************************************
'*******************************************************************************************
