' Validates the report's field list before saving and maintains the row-to-column grouping grid of
' the report settings form. RowToColBuildStyle creates the five string columns and the grid style
' of tabRowToCol once. It then refills the rows whenever pd.GridRowToColFields changes, merging
' values saved in pd.RowToColValues with key values found in pd.PageTable.
' TabSelect_SelectedIndexChanged switches the field selectors between codes and names as tabs
' change. On the row-to-column tab it first writes the grid's current rows back into
' pd.RowToColValues, then calls RowToColBuildStyle, so saved values survive the rebuild that
' clears the rows.
Imports KHCSharpLibrary
Imports KHDataLibrary

Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Shows a message and returns False at the first problem found: a checked row whose alias
    ''' (FieldNameAS) is blank, or two checked rows sharing an alias. Unchecked rows are ignored
    ''' entirely, and with no checked rows the result is True.
    ''' </summary>
    Private Function InputCheck() As Boolean
        Dim intRowCount As Integer = tabField.DefaultView.Count - 1
        ' An upper bound of -1 makes an empty array, which grows only for checked rows.
        Dim strDisplayFields(-1) As String
        Dim i, intDisplayFieldsCount As Integer
        Dim strFieldName, strMessage() As String

        intDisplayFieldsCount = 0 '打印的字段数量
        For i = 0 To intRowCount
            strFieldName = tabField.DefaultView(i).Item("FieldName").ToString
            ' FieldCheck is compared as lowercased text, so both a Boolean True and the string
            ' "True" match.
            If tabField.DefaultView(i).Item("FieldCheck").ToString.ToLower = "true" Then '只检查Check=True的
                ' Grows the array by one slot (the upper bound becomes the current count) and
                ' keeps the earlier aliases.
                ReDim Preserve strDisplayFields(intDisplayFieldsCount + 1 - 1)  '上限为出去名称为空以外的行数再减一
                strDisplayFields(intDisplayFieldsCount) = tabField.DefaultView(i).Item("FieldNameAS").ToString  '显示的中文名称不为空
                If Len(Trim(strDisplayFields(intDisplayFieldsCount))) = 0 Then
                    ' The reported row number is the 1-based position in the default view, so it
                    ' follows the view's current sort and filter rather than the table order.
                    strMessage = New String() {"第", CStr(i + 1), "行（", strFieldName, "）的别名为空，不能保存！！！"}
                    MessageBox.Show(String.Concat(strMessage), "设置", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                intDisplayFieldsCount = intDisplayFieldsCount + 1
            End If
        Next

        '排序后检查重复信息
        Array.Sort(strDisplayFields)
        ' After sorting, equal aliases sit next to each other, so one pass comparing neighbours
        ' finds any duplicate. For zero or one alias the loop does not run.
        For i = 0 To strDisplayFields.Length - 1 - 1
            If strDisplayFields(i) = strDisplayFields(i + 1) Then
                MessageBox.Show("在需要打印的项目内，别名(" + strDisplayFields(i) + ")" + "重" + "复" + "，" + "不" + "能" + "保" + "存" + "！" + "！" + "！", "设置", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function


    Private Sub RowToColBuildStyle()

        '在这里调用grdRowToCol建立样式
        Dim tabStyleRowToCol As DataGridTableStyle
        Dim ToColTextBoxColumn As DataGridTextBoxColumn 'GridColumnStyles--列风格
        Dim strColumns As String
        Dim tmpArray(-1), tmpArray1(-1), tmpArray2(-1) As String
        Dim i As Integer

        tabStyleRowToCol = New DataGridTableStyle
        Static strLastRowToColFields As String = "Start"

        '每一个tabStyle必需要有MappingName 
        If tabRowToCol.Columns.Count = 0 Then
            ' The columns exist only after the first call, so the column setup and table style are
            ' built once. Later calls go straight to the row rebuild check.
            strColumns = "RowToColCode=System.String,RowToColName=System.String"
            strColumns = strColumns + ",RowToColValue=System.String,RowToColState=System.String,RowToColOrder=System.String"
            TableDataHelper.KHTableAddColumn(tabRowToCol, strColumns)

            '创建项目代号信息
            ToColTextBoxColumn = New DataGridTextBoxColumn
            ToColTextBoxColumn.MappingName = "RowToColCode"
            ToColTextBoxColumn.HeaderText = "项目代号"
            ToColTextBoxColumn.Width = 100
            ' Every column is read-only, so the grid only displays the rows built below;
            ' reordering goes through the Up and Down buttons.
            ToColTextBoxColumn.ReadOnly = True
            ToColTextBoxColumn.TextBox.AutoSize = True
            ToColTextBoxColumn.TextBox.BackColor = Color.LightBlue
            tabStyleRowToCol.GridColumnStyles.Add(ToColTextBoxColumn)
            tabRowToCol.Columns("RowToColCode").DefaultValue = ""

            '创建项目名称信息
            ToColTextBoxColumn = New DataGridTextBoxColumn
            ToColTextBoxColumn.MappingName = "RowToColName"
            ToColTextBoxColumn.HeaderText = "项目名称"
            ToColTextBoxColumn.Width = 80
            ToColTextBoxColumn.ReadOnly = True
            ToColTextBoxColumn.TextBox.AutoSize = True
            ToColTextBoxColumn.TextBox.BackColor = Color.LightBlue
            tabStyleRowToCol.GridColumnStyles.Add(ToColTextBoxColumn)
            tabRowToCol.Columns("RowToColName").DefaultValue = ""

            '创建项目值信息
            ToColTextBoxColumn = New DataGridTextBoxColumn
            ToColTextBoxColumn.MappingName = "RowToColValue"
            ToColTextBoxColumn.HeaderText = "标题名称"
            ToColTextBoxColumn.Width = 80
            ToColTextBoxColumn.ReadOnly = True
            ToColTextBoxColumn.TextBox.AutoSize = True
            ToColTextBoxColumn.TextBox.BackColor = Color.LightBlue
            tabStyleRowToCol.GridColumnStyles.Add(ToColTextBoxColumn)
            tabRowToCol.Columns("RowToColValue").DefaultValue = ""

            '创建标题状态信息
            ToColTextBoxColumn = New DataGridTextBoxColumn
            ToColTextBoxColumn.MappingName = "RowToColState"
            ToColTextBoxColumn.HeaderText = "标题状态"
            ToColTextBoxColumn.Width = 80
            ToColTextBoxColumn.ReadOnly = True
            ToColTextBoxColumn.TextBox.AutoSize = True
            ToColTextBoxColumn.TextBox.BackColor = Color.LightBlue
            tabStyleRowToCol.GridColumnStyles.Add(ToColTextBoxColumn)
            tabRowToCol.Columns("RowToColState").DefaultValue = ""

            '创建项目顺序信息
            ToColTextBoxColumn = New DataGridTextBoxColumn
            ToColTextBoxColumn.MappingName = "RowToColOrder"
            ToColTextBoxColumn.HeaderText = "项目顺序"
            ToColTextBoxColumn.Width = 80
            ToColTextBoxColumn.ReadOnly = True
            ToColTextBoxColumn.TextBox.AutoSize = True
            ToColTextBoxColumn.TextBox.BackColor = Color.LightBlue
            tabStyleRowToCol.GridColumnStyles.Add(ToColTextBoxColumn)
            tabRowToCol.Columns("RowToColOrder").DefaultValue = ""


            ' The style is matched to the table by name, so it applies only while grdRowToCol
            ' shows a table with tabRowToCol's TableName.
            tabStyleRowToCol.MappingName = tabRowToCol.TableName
            '表格背选中行的颜色
            tabStyleRowToCol.SelectionBackColor = Color.LightBlue
            tabStyleRowToCol.AllowSorting = False

            ' RowToColOrder holds text, so the view sorts as strings; the fixed five-digit values
            ' written below keep that equal to numeric order.
            tabRowToCol.DefaultView.Sort = "RowToColOrder"


            '讲之前的样式点掉，克隆新样式数量增加太快
            grdRowToCol.TableStyles.Clear()
            grdRowToCol.TableStyles.Add(tabStyleRowToCol)


        End If


        ''用户重新定义了分组的字段


        If pd.GridRowToColFields <> strLastRowToColFields AndAlso Len(pd.GridRowToColFields) > 0 AndAlso pd.PageTable.Rows.Count > 0 Then
            ' Rebuilt with new rows allowed, as a header item is added (cmdAdd_Click): Mono's DataGrid
            ' keeps a row for the first value.
            tabRowToCol.DefaultView.AllowNew = True
            ' Clearing drops all earlier rows, so values worth keeping must already be in
            ' pd.RowToColValues, which TabSelect_SelectedIndexChanged writes before calling here.
            tabRowToCol.Rows.Clear()  '项目名称和项目值
            Dim sep(0) As Char
            Dim strSelectstyle, strSelectKey As String
            Dim i1, i2, i3 As Integer
            Dim tabGridField As DataTable
            Dim str1RowToColFields As String
            Dim newRow As DataRow
            Dim str2RowToColFields As String
            Dim strstyle1 As String
            Dim strSql1() As String
            Dim strSelectKey1 As String

            sep(0) = ","c
            ' Entries are read in pairs: a grouping key column, then the value column that decides
            ' whether a row counts. A last key without its value column is passed over.
            tmpArray = pd.GridRowToColFields.Split(sep)
            ' Without saved values tmpArray1 stays empty, so the saved-value loop below does
            ' nothing and only values found in the data are listed.
            If Len(pd.RowToColValues) > 0 Then
                sep(0) = ";"c
                tmpArray1 = pd.RowToColValues.Split(sep)
            End If

            tabGridField = pd.PageTable
            str1RowToColFields = ","
            i2 = 0

            ' Step 2 with upper bound Length-2 visits the index pairs (0,1), (2,3) and so on; for
            ' example "Dept,Qty,Area" has Length 3, so only i=0 runs.
            For i = 0 To tmpArray.Length - 2 Step 2
                ' A pair naming a column that PageTable lacks is skipped whole.
                If tabGridField.Columns.IndexOf(tmpArray(i)) >= 0 And tabGridField.Columns.IndexOf(tmpArray(i + 1)) >= 0 Then
                    strSelectKey = tmpArray(i)
                    strSelectstyle = pd.GetSelectStyle(strSelectKey, pd.GridSelectStyle, strSelectKey)
                    str2RowToColFields = ","
                    strstyle1 = pd.GetSelectStyle(tmpArray(i + 1) + ".Group", pd.GridSelectStyle, pd.GetSelectStyle(tmpArray(i + 1), pd.GridSelectStyle, tmpArray(i + 1)))

                    '跟踪缓冲列表的值，设置RowToColValue值。
                    For i1 = 0 To tmpArray1.Length - 1
                        ' Finds the saved entry "key:v1,v2" for this key; the length test requires
                        ' at least one character after the colon. The Exit For below means only
                        ' the first matching entry is used.
                        If Len(tmpArray1(i1)) > Len(strSelectKey) + 1 AndAlso tmpArray1(i1).Substring(0, Len(strSelectKey) + 1) = strSelectKey + ":" Then
                            sep(0) = ","c
                            tmpArray2 = tmpArray1(i1).Substring(Len(strSelectKey) + 1).Split(sep)
                            For i3 = 0 To tmpArray2.Length - 1
                                ' Single quotes are doubled so that a value containing ' still
                                ' forms a valid Select filter.
                                strSql1 = New String() {"RowToColCode='", strSelectKey.Replace("'", "''"), "' and RowToColValue='", tmpArray2(i3).Replace("'", "''"), "'"}
                                ' Because the rows were cleared, this only catches repeats within
                                ' this rebuild, such as a value saved twice or the same key named
                                ' in two pairs.
                                If tabRowToCol.Select(String.Concat(strSql1)).Length = 0 Then
                                    newRow = tabRowToCol.NewRow

                                    i2 = i2 + 1
                                    newRow("RowToColCode") = strSelectKey
                                    newRow("RowToColName") = strSelectstyle
                                    newRow("RowToColValue") = tmpArray2(i3)
                                    ' Str gives a positive number a leading space, which LTrim
                                    ' removes. Because i2 runs across all pairs, order follows
                                    ' insertion: the first row gets "10001" and the next gets
                                    ' "10002". Saved values therefore come first, in their saved
                                    ' order, followed by new ones in data-row order.
                                    newRow("RowToColOrder") = LTrim(Str(10000 + i2))
                                    tabRowToCol.Rows.Add(newRow)
                                End If
                                str1RowToColFields = str1RowToColFields + strstyle1 + tmpArray2(i3) + ","
                                ' Holds this pair's values as ",v1,v2,", so the later ",value,"
                                ' search matches whole values only; for example, A does not match
                                ' inside AB.
                                str2RowToColFields = str2RowToColFields + tmpArray2(i3) + ","
                            Next
                            Exit For
                        End If
                    Next
                    For i1 = 0 To tabGridField.Rows.Count - 1
                        ' Val reads the leading number of the text, so a blank, "0" or non-numeric
                        ' value gives 0 and the row is not counted, while "2.5" counts.
                        If Val(tabGridField.Rows(i1).Item(tmpArray(i + 1)).ToString) <> 0 Then

                            strSelectKey1 = tabGridField.Rows(i1).Item(strSelectKey).ToString
                            ' Empty key values are grouped under the display name followed by (空),
                            ' so blanks get one row of their own.
                            If strSelectKey1 = "" Then strSelectKey1 = strSelectstyle + "(" + "空" + ")"
                            ' Values already taken from the saved entry or from earlier data rows
                            ' are skipped, so each value yields one row per pair.
                            If str2RowToColFields.IndexOf("," + strSelectKey1 + ",") < 0 Then
                                '查找有没有现成的值
                                strSql1 = New String() {"RowToColCode='", strSelectKey.Replace("'", "''"), "' and RowToColValue='", strSelectKey1.Replace("'", "''"), "'"}
                                If tabRowToCol.Select(String.Concat(strSql1)).Length = 0 Then
                                    newRow = tabRowToCol.NewRow

                                    i2 = i2 + 1
                                    newRow("RowToColCode") = strSelectKey
                                    newRow("RowToColName") = strSelectstyle
                                    newRow("RowToColValue") = strSelectKey1
                                    ' Only values found in the data but absent from the saved list
                                    ' get the 新增 state; saved values keep the column default "".
                                    newRow("RowToColState") = "新增"
                                    newRow("RowToColOrder") = LTrim(Str(10000 + i2))
                                    tabRowToCol.Rows.Add(newRow)
                                End If
                                str1RowToColFields = str1RowToColFields + strstyle1 + strSelectKey1 + ","
                                str2RowToColFields = str2RowToColFields + strSelectKey1 + ","
                            End If
                        End If
                    Next
                End If
            Next
            ' Marks the rebuilt rows as unchanged.
            tabRowToCol.AcceptChanges()
            tabRowToCol.DefaultView.AllowNew = False

            tabGridField = Nothing
        End If
        ' This is recorded even when the rebuild was skipped, for example because PageTable was
        ' empty, so a later call with the same field list will not rebuild.
        strLastRowToColFields = pd.GridRowToColFields

    End Sub

    ''' <summary>
    ''' 检查值以后是否与之前不相同，
    ''' 如果为新定义的Select，创建新的模版
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TabSelect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabSelect.SelectedIndexChanged

        ' On the Field tab the selectors are passed through FieldNameToCode; on every other tab
        ' they are passed through FieldCodeToName.
        If TabSelect.SelectedIndex = GetTabIndex("Field") Then
            cmdUp.Enabled = True
            cmdDown.Enabled = True
            cmdAdd.Enabled = True
            cmdNewField.Enabled = blnNewField
            cmdCheck.Enabled = True

            chcGridTotalFields.Value = FieldNameToCode(chcGridTotalFields.Value)
            chcGridChineseField.Value = FieldNameToCode(chcGridChineseField.Value)
            chcGridSortFields.Value = FieldNameToCode(chcGridSortFields.Value)
            chcGridStatisticsFields.Value = FieldNameToCode(chcGridStatisticsFields.Value)
            chcGridSumFields.Value = FieldNameToCode(chcGridSumFields.Value)
            chcGridPaginationFields.Value = FieldNameToCode(chcGridPaginationFields.Value)
            chcGridRowToColFields.Value = FieldNameToCode(chcGridRowToColFields.Value)


        Else
            ' Up and Down work on the Header and RowToCol tabs, while Add is enabled only on
            ' Header.
            If TabSelect.SelectedIndex = GetTabIndex("Header") OrElse TabSelect.SelectedIndex = GetTabIndex("RowToCol") Then
                cmdUp.Enabled = True
                cmdDown.Enabled = True
                If TabSelect.SelectedIndex = GetTabIndex("Header") Then
                    cmdAdd.Enabled = True
                Else
                    cmdAdd.Enabled = False
                End If
            Else
                cmdUp.Enabled = False
                cmdDown.Enabled = False
                cmdAdd.Enabled = False
            End If
            cmdNewField.Enabled = False
            cmdCheck.Enabled = False

            chcGridTotalFields.Value = FieldCodeToName(chcGridTotalFields.Value)
            chcGridChineseField.Value = FieldCodeToName(chcGridChineseField.Value)
            chcGridSortFields.Value = FieldCodeToName(chcGridSortFields.Value)
            chcGridStatisticsFields.Value = FieldCodeToName(chcGridStatisticsFields.Value)
            chcGridSumFields.Value = FieldCodeToName(chcGridSumFields.Value)
            chcGridPaginationFields.Value = FieldCodeToName(chcGridPaginationFields.Value)
            chcGridRowToColFields.Value = FieldCodeToName(chcGridRowToColFields.Value)

        End If


        ' Re-runs the grdField cell-change handler with Nothing for both arguments, so that
        ' handler must not rely on sender or e.
        grdField_CurrentCellChanged(Nothing, Nothing)
        Dim intCount As Integer
        Dim strRowToColValues As String
        ''对行转列的参数赋值
        If TabSelect.SelectedIndex <> GetTabIndex("RowToCol") OrElse pd Is Nothing Then
            Return
        End If
        ' The rest runs only on the RowToCol tab with pd set.
        intCount = 0
        strRowToColValues = ""
        ' Serializes the view, sorted by RowToColOrder, in the format RowToColBuildStyle parses.
        ' Consecutive rows with the same code form one entry, so rows (Dept,A), (Dept,B), (Area,X)
        ' give "Dept:A,B;Area:X".
        Do While intCount <= tabRowToCol.DefaultView.Count - 1
            Dim strMainKeyV, strRowToColValue As String
            strMainKeyV = tabRowToCol.DefaultView(intCount)("RowToColCode")
            strRowToColValue = tabRowToCol.DefaultView(intCount)("RowToColValue")
            '建立行转列的缓冲列表的值
            If intCount = 0 OrElse strMainKeyV <> tabRowToCol.DefaultView(intCount - 1)("RowToColCode") Then
                ' If a code reappears after a different one, it starts a second entry, and the
                ' parser uses only the first entry for that code.
                strRowToColValues = strRowToColValues & IIf(Len(strRowToColValues) = 0, "", ";") & strMainKeyV & ":" & strRowToColValue
            Else
                strRowToColValues = strRowToColValues & IIf(Len(strRowToColValues) = 0, "", ",") & strRowToColValue
            End If
            intCount = intCount + 1
        Loop
        pd.RowToColValues = strRowToColValues
        ' On this tab the selector holds names, so it is converted back to codes before
        ' RowToColBuildStyle compares it with the last field list.
        pd.GridRowToColFields = FieldNameToCode(chcGridRowToColFields.Value)
        ' The rows are rebuilt only if the field list changed; otherwise the grid keeps its
        ' current rows.
        RowToColBuildStyle()

    End Sub

End Class
