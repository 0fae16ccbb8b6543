Imports System.Data.SqlClient
Imports KHDataLibrary.TableDataHelper
Imports KHDataLibrary.SqlCommandHelper
Imports KHCSharpLibrary.Combos
Imports KHPublicLibrary.PublicString
Imports KHPublicLibrary.PublicVariable

''' <summary>
''' Dialog that builds a filter clause from rows of field, condition and value. cmdOk joins the rows
''' into ReturnSql. When ResourceManage is supplied, whole condition lists can also be saved under a
''' name, renamed or deleted.
''' </summary>
Public Class FrmFieldFind

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' FieldObjectType values that get day-range handling. cmdOk wraps both this list and the type
    ''' in commas before searching, so "datetime" matches only as a whole entry and not inside
    ''' "smalldatetime". A .NET column type name such as "DateTime" also matches once lowercased.
    ''' </summary>
    Const cstrDataTypeDateTime As String = "datetimepicker,datepicker,datetimepickerreadonly,datepickerreadonly,datetime,smalldatetime"
    ''' <summary>
    ''' Read only by cboResource_SelectedIndexChanged, where it must be positive for the save button
    ''' to be enabled.
    ''' </summary>
    Public FunctionID As Integer

    ''' <summary>
    ''' When set and it has a table style, its first style's column mappings and header texts define
    ''' the selectable fields, and its DataSource (a DataTable or a DataView's table) fills tabData.
    ''' </summary>
    Public grdData As DataGrid
    ''' <summary>
    ''' Saved condition sets, with columns ResourceObject, ResourceName and ResourceValue. Rows are
    ''' filtered by ResourceObject, and the Nth filtered row matches cboResource item N+1, because
    ''' item 0 is the new-condition entry. When it is Nothing, saving is refused and cboResource is
    ''' disabled.
    ''' </summary>
    Public ResourceManage As DataTable
    Public ResourceObject As String = "查询条件"

    ''' <summary>
    ''' Set only when cmdOk finishes without error; the caller reads it after DialogResult.OK.
    ''' </summary>
    Public ReturnSql As String
    Public tabData As DataTable
    ''' <summary>
    ''' Field list keyed on FieldCodeAS, which cmdOk looks up with Rows.Find. A caller-supplied
    ''' table needs the same columns and primary key; otherwise it is built in LoadComboBoxItem.
    ''' </summary>
    Public tabField As DataTable

    Public UserID As Integer

    Private Sub cboCondition_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCondition.SelectedIndexChanged
        ' Adding needs both a field and a condition.
        If cboField.Text <> "" And cboCondition.Text <> "" Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If
    End Sub

    Private Sub cboField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectedIndexChanged
        If cboField.Text <> "" And cboCondition.Text <> "" Then
            cmdAdd.Enabled = True
            ' A value chosen for the previous field no longer applies, so it is cleared. This
            ' happens only when both combos have text.
            chcFieldValue.Value = ""
        Else
            cmdAdd.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Item 0 starts an empty condition list. Any other item loads a saved set, and the save button
    ''' then turns into a delete button.
    ''' </summary>
    Private Sub cboResource_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboResource.SelectedIndexChanged
        Dim drs() As DataRow
        Dim strValue As String
        If cboResource.Text = "添加新条件" Then
            LvwConditionList.Items.Clear()
            cmdDel.Enabled = False
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
            If cboCondition.Items.Count > 0 Then cboCondition.SelectedIndex = 0
            If cboRelation.Items.Count > 0 Then cboRelation.SelectedIndex = 0
            chcFieldValue.Value = ""
            cmdSave.Text = "保  存"
            ' The list was cleared just above, so the count test fails and saving stays disabled
            ' until cmdAdd adds a row.
            If FunctionID > 0 And UserID > 0 And Not ResourceManage Is Nothing And LvwConditionList.Items.Count > 0 Then
                cmdSave.Enabled = True
            Else
                cmdSave.Enabled = False
            End If
        Else
            ' The combo index minus one picks the filtered row. For example, combo item 2 reads
            ' drs(1).
            drs = ResourceManage.Select("ResourceObject='" + ResourceObject + "'")
            ' Out of range, strValue stays Nothing, Len gives 0, and the list shown is left as it
            ' was.
            If cboResource.SelectedIndex - 1 >= 0 And cboResource.SelectedIndex - 1 <= drs.Length - 1 Then
                strValue = drs(cboResource.SelectedIndex - 1).Item("ResourceValue").ToString()
            End If
            If Len(strValue) > 0 Then
                PutResourceValue(LvwConditionList, strValue)
                If LvwConditionList.Items.Count > 0 Then
                    cmdDel.Enabled = True
                Else
                    cmdDel.Enabled = False
                End If
            End If
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
            If cboCondition.Items.Count > 0 Then cboCondition.SelectedIndex = 0
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
            chcFieldValue.Value = ""
            ' The same button now deletes the loaded set. cmdAdd and cmdDel turn it back into a
            ' save button after an edit.
            cmdSave.Text = "清  除"
            cmdSave.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Refills the value dropdown each time it opens, using the rows KHTableCopy returns for the
    ''' selected column of tabData.
    ''' </summary>
    Private Sub chcFieldValue_DropDownShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles chcFieldValue.DropDownShown
        Dim cboFieldValue As CheckCombo = CType(sender, CheckCombo)
        cboFieldValue.ClearAllNodes()
        If tabData Is Nothing Then
        Else
            Dim strFieldName As String
            ' SelectedValue is the FieldCodeAS key. The trailing "自定义" entry has an empty key,
            ' which is not a column, so its dropdown stays empty.
            strFieldName = cboField.SelectedValue
            If tabData.Columns.IndexOf(strFieldName) < 0 Then
            Else
                Dim tabTemp As DataTable = KHTableCopy(tabData, strFieldName, Nothing, strFieldName, strFieldName, Nothing)
                Dim i As Integer
                For Each dmrsTemp As DataRow In tabTemp.Rows
                    ' The test comes before the add and i starts at 0, so at most 301 values are
                    ' listed.
                    If i > 300 Then Exit For
                    cboFieldValue.TreeDropDown.Nodes.Add(dmrsTemp.Item(strFieldName).ToString())
                    i = i + 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A multi-pick value such as "a, b" becomes "a,b", so the comma split used by the 包括
    ''' conditions gets no leading spaces.
    ''' </summary>
    Private Sub chcFieldValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chcFieldValue.ValueChanged
        If chcFieldValue.Value <> Nothing Then
            chcFieldValue.Value = chcFieldValue.Value.Trim()
            chcFieldValue.Value = chcFieldValue.Value.Replace(", ", ",")
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Row layout that cmdOk, GetResourceValue and PutResourceValue all rely on: Tag is the
        ' field key, Text (SubItems(0)) is the relation, SubItems(1) is the field caption,
        ' SubItems(2) is the condition and SubItems(3) is the value.
        Dim itmNew As System.Windows.Forms.ListViewItem = New ListViewItem
        ' The first row gets no relation, so the clause never starts with a connector.
        If LvwConditionList.Items.Count > 0 Then
            itmNew.Text = cboRelation.Text
        End If
        itmNew.Tag = cboField.SelectedValue
        itmNew.SubItems.Add(cboField.Text)
        itmNew.SubItems.Add(cboCondition.Text)
        itmNew.SubItems.Add(chcFieldValue.Value)

        LvwConditionList.Items.Add(itmNew)
        ' Resets the relation to the first entry, " and ".
        cboRelation.SelectedIndex = 0
        cmdDel.Enabled = True
        cmdOk.Enabled = True
        ' Editing a loaded set switches the button from delete back to save.
        If cboResource.SelectedIndex > 0 Then
            cmdSave.Text = "保  存"
        End If
        If Not ResourceManage Is Nothing And LvwConditionList.Items.Count > 0 Then
            cmdSave.Enabled = True
        Else
            cmdSave.Enabled = False
        End If
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Dim I As Integer
        If LvwConditionList.SelectedItems.Count > 0 Then
            ' Each pass removes SelectedItems(0), because the selection shrinks as rows go. The
            ' count is taken once, so every selected row is removed.
            For I = 0 To LvwConditionList.SelectedItems.Count - 1
                LvwConditionList.Items.Remove(LvwConditionList.SelectedItems.Item(0))
            Next
        Else
            ' With nothing selected, the last row is removed.
            LvwConditionList.Items.RemoveAt(LvwConditionList.Items.Count - 1)
        End If

        If LvwConditionList.Items.Count < 1 Then
            cmdDel.Enabled = False
        Else
            ' Whatever row is now first loses its relation text, keeping the rule set in cmdAdd.
            If LvwConditionList.Items.Item(0).Text <> "" Then
                LvwConditionList.Items.Item(0).Text = ""
            End If
        End If

        If cboResource.SelectedIndex > 0 Then
            cmdSave.Text = "保  存"
        End If
        If Not ResourceManage Is Nothing And LvwConditionList.Items.Count > 0 Then
            cmdSave.Enabled = True
        Else
            cmdSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Turns each row into one predicate and joins them using the relation texts. Any exception
    ''' shows a message and closes with Cancel, leaving ReturnSql unchanged.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim strTableCode As String = ""
        Dim strReturn As String = ""
        Dim blnAddop As Boolean = False
        Try
            Dim j As Integer
            Dim itmTemp As System.Windows.Forms.ListViewItem
            Dim dmrsTemp As DataRow
            Dim strFieldObjectType As String
            Dim strSubItemText As String
            For j = 0 To LvwConditionList.Items.Count - 1
                itmTemp = LvwConditionList.Items(j)
                ' Rewrites the row's Tag from field key to column expression. An empty TableCode
                ' gives FieldCode. A TableCode ending in "_select" gives FieldDataSource in
                ' parentheses. Any other gives TableCode.FieldCode, so TableCode "a" with
                ' FieldCode "b" becomes "a.b". If no row is found, the Tag is used as it stands.
                dmrsTemp = tabField.Rows.Find(itmTemp.Tag)
                If Not dmrsTemp Is Nothing Then
                    strTableCode = dmrsTemp("TableCode").ToString()
                    strFieldObjectType = dmrsTemp("FieldObjectType").ToString()
                    If strTableCode = "" Then
                        itmTemp.Tag = dmrsTemp("FieldCode").ToString()
                    Else
                        If strTableCode.EndsWith("_select") Then
                            itmTemp.Tag = dmrsTemp("FieldDataSource").ToString()
                            If itmTemp.Tag.ToString().Trim().EndsWith(")") = False Then
                                itmTemp.Tag = "(" & itmTemp.Tag & ")"
                            End If
                        Else
                            itmTemp.Tag = strTableCode & "." & dmrsTemp("FieldCode").ToString()
                        End If
                    End If
                End If

                strSubItemText = itmTemp.SubItems(2).Text
                ' A quote in the value is doubled, as the filter's literals take it; a custom
                ' condition is used as typed.
                If strSubItemText <> " 自定义 " Then itmTemp.SubItems(3).Text = itmTemp.SubItems(3).Text.Replace("'", "''")
                If strSubItemText = " 等于 " Then
                    ' A date value without ":" covers the whole day. A value d becomes (Tag >= 'd'
                    ' and Tag<='d 23:59:59'). A value that has a time is used as both bounds.
                    If ("," & cstrDataTypeDateTime & ",").IndexOf("," & strFieldObjectType.ToLower() & ",") >= 0 Then
                        strTableCode = "(" & itmTemp.Tag & " >= '" & itmTemp.SubItems(3).Text & "' and " & itmTemp.Tag & "<='" & itmTemp.SubItems(3).Text & IIf(itmTemp.SubItems(3).Text.IndexOf(":") >= 0, "", " 23:59:59") & "')"
                    Else
                        strTableCode = itmTemp.Tag & "='" & itmTemp.SubItems(3).Text & "'"
                    End If
                ElseIf strSubItemText = " 大于 " Then
                    If ("," & cstrDataTypeDateTime & ",").IndexOf("," & strFieldObjectType.ToLower() & ",") >= 0 Then
                        ' CDate throws on a value that is not a date, which ends in the error
                        ' message. The next day is formatted by Date's culture-dependent string
                        ' conversion, so "greater than d" means from the start of the following
                        ' day.
                        Dim dteFieldValue As Date = CDate(itmTemp.SubItems(3).Text)
                        strTableCode = itmTemp.Tag & ">='" & dteFieldValue.AddDays(1) & "'"
                    Else
                        strTableCode = itmTemp.Tag & ">'" & itmTemp.SubItems(3).Text & "'"
                    End If
                ElseIf strSubItemText = " 小于 " Then
                    strTableCode = itmTemp.Tag & "<'" & itmTemp.SubItems(3).Text & "'"
                ElseIf strSubItemText = " 大于等于 " Then
                    strTableCode = itmTemp.Tag & ">='" & itmTemp.SubItems(3).Text & "'"
                ElseIf strSubItemText = " 小于等于 " Then
                    If ("," & cstrDataTypeDateTime & ",").IndexOf("," & strFieldObjectType.ToLower() & ",") >= 0 Then
                        Dim dteFieldValue As Date = CDate(itmTemp.SubItems(3).Text)
                        ' For dates, "up to and including d" becomes "before the day after d", so
                        ' any time on d still matches.
                        strTableCode = itmTemp.Tag & "<'" & dteFieldValue.AddDays(1) & "'"
                    Else
                        strTableCode = itmTemp.Tag & "<='" & itmTemp.SubItems(3).Text & "'"
                    End If
                ElseIf strSubItemText = " 不等于 " Then
                    If ("," & cstrDataTypeDateTime & ",").IndexOf("," & strFieldObjectType.ToLower() & ",") >= 0 Then
                        ' The opposite of the equals range: before the start of the day or after
                        ' its end.
                        strTableCode = "(" & itmTemp.Tag & " < '" & itmTemp.SubItems(3).Text & "' or " & itmTemp.Tag & ">'" & itmTemp.SubItems(3).Text & IIf(itmTemp.SubItems(3).Text.IndexOf(":") >= 0, "", " 23:59:59") & "')"
                    Else
                        strTableCode = itmTemp.Tag & "<>'" & itmTemp.SubItems(3).Text & "'"
                    End If
                ElseIf strSubItemText = " 包含 " Then
                    ' For dates, 包含 builds the same whole-day range as 等于.
                    If ("," & cstrDataTypeDateTime & ",").IndexOf("," & strFieldObjectType.ToLower() & ",") >= 0 Then
                        strTableCode = "(" & itmTemp.Tag & " >= '" & itmTemp.SubItems(3).Text & "' and " & itmTemp.Tag & "<='" & itmTemp.SubItems(3).Text & IIf(itmTemp.SubItems(3).Text.IndexOf(":") >= 0, "", " 23:59:59") & "')"
                    Else
                        ' LvwConditionList.Items(j) is itmTemp, so this value has already had its
                        ' quotes doubled.
                        strTableCode = itmTemp.Tag & " like '%" & LvwConditionList.Items(j).SubItems(3).Text & "%'"
                    End If
                ElseIf strSubItemText = " 不包含 " Then
                    strTableCode = itmTemp.Tag & " not like '%" & LvwConditionList.Items(j).SubItems(3).Text & "%'"
                ElseIf strSubItemText = " 包括 " Then
                    ' Full-width commas count as separators. An input of "a，b,c" gives
                    ' in('a','b','c'), and an empty value gives in('').
                    Dim itmValue As String = itmTemp.SubItems(3).Text().Replace("，", ",")
                    Dim aryItem() As String = itmValue.Split(",")
                    itmValue = "("
                    Dim k As Integer
                    For k = 0 To aryItem.Length - 1
                        If k = 0 Then
                            itmValue = itmValue & "'" & aryItem(k) & "'"
                        Else
                            itmValue = itmValue & ",'" & aryItem(k) & "'"
                        End If
                    Next
                    itmValue = itmValue & ")"
                    strTableCode = itmTemp.Tag & " in" & itmValue
                ElseIf strSubItemText = " 不包括 " Then
                    Dim itmValue As String = itmTemp.SubItems(3).Text().Replace("，", ",")
                    Dim aryItem() As String = itmValue.Split(",")
                    itmValue = "("
                    Dim k As Integer
                    For k = 0 To aryItem.Length - 1
                        If k = 0 Then
                            itmValue = itmValue & "'" & aryItem(k) & "'"
                        Else
                            itmValue = itmValue & ",'" & aryItem(k) & "'"
                        End If
                    Next
                    itmValue = itmValue & ")"
                    strTableCode = itmTemp.Tag & " not in" & itmValue
                ElseIf strSubItemText = " 左包含 " Then
                    strTableCode = itmTemp.Tag & " like '" & LvwConditionList.Items(j).SubItems(3).Text & "%'"
                ElseIf strSubItemText = " 右包含 " Then
                    strTableCode = itmTemp.Tag & " like '%" & LvwConditionList.Items(j).SubItems(3).Text & "'"
                ElseIf strSubItemText = " 空值 " Then
                    strTableCode = itmTemp.Tag & " is null"
                ElseIf strSubItemText = " 非空 " Then
                    strTableCode = itmTemp.Tag & " is not null"
                ElseIf strSubItemText = " 自定义 " Then
                    ' The typed text follows the column expression. An empty key gives only a
                    ' space before the text.
                    strTableCode = itmTemp.Tag & " " & itmTemp.SubItems(3).Text
                End If

                ' Tracks a single open parenthesis. A relation ending in "(" opens one, and one
                ' starting with ")" closes it; ") and (" does both and leaves it open.
                If itmTemp.Text.StartsWith(")") Then blnAddop = False
                If itmTemp.Text.EndsWith("(") Then blnAddop = True

                ' Rows A, B with " or (" and C with ") and " give "A or (B) and C". A later row
                ' with empty relation text is joined with " and ".
                If Len(strReturn) = 0 Then
                    strReturn = strReturn + strTableCode
                Else
                    If Len(itmTemp.Text) > 0 Then
                        strReturn = strReturn & itmTemp.Text & strTableCode
                    Else
                        strReturn = strReturn & " and " & strTableCode
                    End If
                End If
                itmTemp = Nothing
            Next
            ' Closes a parenthesis still open after the last row, so a final " and (" row gives "A
            ' and (B)".
            If blnAddop = True Then
                strReturn = strReturn & ")"
            End If

            ReturnSql = strReturn
            Me.DialogResult = DialogResult.OK
        Catch eclErr As Exception
            MessageBox.Show("生成查找语句时发生错误!!!", "错误提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = DialogResult.Cancel
        End Try
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim strConditionName As String
        Dim strValue As String
        If ResourceManage Is Nothing Then
            Exit Sub
        End If
        If cboResource.Text = "添加新条件" Then
            If LvwConditionList.Items.Count > 0 Then
                strConditionName = ""
' Prompts again until the name is unused. An empty name, which is also what cancelling the box
' returns, abandons the save.
BeginSaveName:
                strConditionName = InputBox("请输入保存条件名称:", "设置条件名称", strConditionName)

                If Len(strConditionName) = 0 Then
                Else
                    ' Items.IndexOf matches the whole name exactly, so only an identical name
                    ' counts as a duplicate.
                    If cboResource.Items.IndexOf(strConditionName) >= 0 Then
                        MessageBox.Show("输入的条件名称(" & strConditionName & ")重复，请另起名称!", "设置条件", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GoTo BeginSaveName
                    End If
                End If

                If Len(strConditionName) > 0 Then
                    strValue = GetResourceValue(LvwConditionList)
                    Dim drNew As DataRow = ResourceManage.NewRow()
                    drNew("ResourceObject") = ResourceObject
                    drNew("ResourceName") = strConditionName
                    drNew("ResourceValue") = strValue
                    ' The new row is added to ResourceManage only; writing it to storage is left
                    ' to the caller.
                    ResourceManage.Rows.Add(drNew)
                    cboResource.Items.Add(strConditionName)

                    ' Selecting the new entry runs cboResource_SelectedIndexChanged, which reloads
                    ' the list from the stored value.
                    cboResource.SelectedIndex = cboResource.Items.Count - 1
                    cmdSave.Text = "清  除"
                End If
            End If
        Else
            ' "保  存" here means a loaded set was edited. The set keeps its row and may be renamed;
            ' keeping its own name is allowed, but an empty name re-prompts, including on cancel.
            If cmdSave.Text = "保  存" Then
                '修改信息
                Dim strCurrentConditionName As String = cboResource.Items.Item(cboResource.SelectedIndex)
                strConditionName = cboResource.Items.Item(cboResource.SelectedIndex)
BeginEditName:
                strConditionName = InputBox("请输入修改条件名称:", "设置条件名称", strConditionName)
                If Len(strConditionName) > 0 Then
                    If cboResource.Items.IndexOf(strConditionName) >= 0 And strConditionName <> strCurrentConditionName Then
                        MessageBox.Show("输入的条件名称(" & strConditionName & ")重复，请另起名称!", "设置条件", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GoTo BeginEditName
                    End If
                Else
                    MessageBox.Show("输入的条件名称为空值，请另起名称!", "设置条件", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GoTo BeginEditName
                End If
                strValue = GetResourceValue(LvwConditionList)
                ' Same index-minus-one mapping as when loading.
                Dim drEdit As DataRow = ResourceManage.Select("ResourceObject='" + ResourceObject + "'")(cboResource.SelectedIndex - 1)
                drEdit("ResourceName") = strConditionName
                drEdit("ResourceValue") = strValue

                If strConditionName <> strCurrentConditionName Then
                    cboResource.Items.Item(cboResource.SelectedIndex) = strConditionName
                    cboResource.Text = strConditionName
                End If

                cmdSave.Text = "清  除"
            Else
                Dim intIndex As Integer = cboResource.SelectedIndex
                ' Delete only marks the row. Select skips deleted rows by default, so later index
                ' mapping stays aligned with the combo once the item is removed.
                ResourceManage.Select("ResourceObject='" + ResourceObject + "'")(intIndex - 1).Delete()
                cboResource.Items.Remove(cboResource.Items(intIndex))
                LvwConditionList.Items.Clear()
                ' Index 0 runs the new-condition branch of cboResource_SelectedIndexChanged.
                cboResource.SelectedIndex = 0
            End If
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
            If cboCondition.Items.Count > 0 Then cboCondition.SelectedIndex = 0
            If cboRelation.Items.Count > 0 Then cboRelation.SelectedIndex = 0
            chcFieldValue.Value = ""
        End If
    End Sub

    Private Sub FrmFieldFind_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LvwConditionList.FullRowSelect = True
        LvwConditionList.MultiSelect = True

        LoadComboBoxItem()
    End Sub

    ''' <summary>
    ''' Writes each row as braced parts: the Tag, then every subitem, including the relation. A row
    ''' with key F, no relation, caption Name, " 等于 " and x gives "{F}{}{Name}{ 等于 }{x}".
    ''' </summary>
    Private Function GetResourceValue(ByVal Lvw As System.Windows.Forms.ListView)
        Dim i As Integer
        Dim strValue As String = ""
        With Lvw
            For i = 0 To .Items.Count - 1
                strValue = strValue & "{" & .Items(i).Tag & "}"
                Dim k As Integer
                For k = 0 To .Items(i).SubItems.Count - 1
                    strValue = strValue & "{" & .Items(i).SubItems(k).Text & "}"
                Next
            Next
        End With
        Return strValue
    End Function

    ''' <summary>
    ''' Builds tabField when none was given, fills the field combo, loads the saved-set names, and
    ''' fills the fixed condition and relation lists. Setting the first item of each combo raises
    ''' their change handlers.
    ''' </summary>
    Private Sub LoadComboBoxItem()
        Dim intIndex As Integer
        Dim objRow() As Object
        Dim tabDataSource As DataTable
        Const cstrFieldCodeAs As String = "FieldCodeAS"
        Const cstrFieldName As String = "FieldName"
        Dim strColumn As String

        If tabField Is Nothing Then
            tabField = New DataTable()

            strColumn = "TableCode=System.String,FieldCode=System.String,FieldCodeAS=System.String,FieldName=System.String,FieldDataSource=System.String,FieldObjectType=System.String"
            KHTableAddColumn(tabField, strColumn)
            Dim constraint() As DataColumn = New DataColumn() {tabField.Columns(cstrFieldCodeAs)}
            tabField.PrimaryKey = constraint

            If Not grdData Is Nothing AndAlso grdData.TableStyles.Count > 0 Then
                If tabData Is Nothing Then
                    If TypeOf grdData.DataSource Is DataTable Then
                        tabData = CType(grdData.DataSource, DataTable)
                    ElseIf TypeOf grdData.DataSource Is DataView Then
                        tabData = CType(grdData.DataSource, DataView).Table
                    End If
                End If
                With grdData.TableStyles(0)
                    For intIndex = 0 To .GridColumnStyles.Count - 1
                        Dim drNewRow As DataRow = tabField.NewRow()
                        drNewRow("TableCode") = ""
                        drNewRow("FieldCode") = .GridColumnStyles(intIndex).MappingName
                        drNewRow("FieldCodeAS") = .GridColumnStyles(intIndex).MappingName
                        drNewRow("FieldName") = .GridColumnStyles(intIndex).HeaderText
                        drNewRow("FieldDataSource") = ""
                        ' FieldObjectType is the .NET type name, such as "String" or "DateTime".
                        ' Every grid column's MappingName must exist in tabData.
                        drNewRow("FieldObjectType") = tabData.Columns(.GridColumnStyles(intIndex).MappingName).DataType.Name
                        tabField.Rows.Add(drNewRow)
                    Next
                End With
            Else
                If tabData Is Nothing Then
                    ' With neither grid styles nor data, it returns here and the combos stay
                    ' unfilled.
                    Exit Sub
                Else
                    With tabField
                        For intIndex = 0 To tabData.Columns.Count - 1
                            Dim drNewRow As DataRow = .NewRow()
                            drNewRow("TableCode") = ""
                            drNewRow("FieldCode") = tabData.Columns(intIndex).ColumnName
                            drNewRow("FieldCodeAS") = tabData.Columns(intIndex).ColumnName
                            drNewRow("FieldName") = tabData.Columns(intIndex).ColumnName
                            drNewRow("FieldDataSource") = ""
                            drNewRow("FieldObjectType") = tabData.Columns(intIndex).DataType.Name
                            .Rows.Add(drNewRow)
                        Next
                    End With
                End If
            End If
        End If
        ' The field combo shows FieldName and returns FieldCodeAS.
        strColumn = cstrFieldCodeAs & "=System.String," & cstrFieldName & "=System.String"
        KHTableAddColumn(tabDataSource, strColumn)
        For intIndex = 0 To tabField.Rows.Count - 1
            ReDim objRow(1)
            objRow(0) = tabField.Rows(intIndex)(cstrFieldCodeAs).ToString()
            objRow(1) = tabField.Rows(intIndex)(cstrFieldName).ToString()
            tabDataSource.Rows.Add(objRow)
        Next
        ' The custom entry goes last, with an empty key.
        ReDim objRow(1)
        objRow(0) = ""
        objRow(1) = "自定义"
        tabDataSource.Rows.Add(objRow)
        cboField.ValueMember = cstrFieldCodeAs
        cboField.DisplayMember = cstrFieldName
        cboField.DataSource = tabDataSource

        cboResource.Items.Clear()
        cboResource.Items.Add("添加新条件")
        If Not ResourceManage Is Nothing Then
            ' Names are listed in the order Select returns the rows, which the index-minus-one
            ' lookups depend on.
            Dim drs() As DataRow = ResourceManage.Select("ResourceObject='" + ResourceObject + "'")
            For intIndex = 0 To drs.Length - 1
                cboResource.Items.Add(drs(intIndex).Item("ResourceName"))
            Next
        Else
            cboResource.Enabled = False
        End If

        cboCondition.Items.Clear()
        ' These texts, spaces included, must match the literals compared in cmdOk exactly.
        cboCondition.Items.Add(" 包含 ")
        cboCondition.Items.Add(" 等于 ")
        cboCondition.Items.Add(" 包括 ")
        cboCondition.Items.Add(" 大于 ")
        cboCondition.Items.Add(" 小于 ")
        cboCondition.Items.Add(" 大于等于 ")
        cboCondition.Items.Add(" 小于等于 ")
        cboCondition.Items.Add(" 不等于 ")
        cboCondition.Items.Add(" 不包含 ")
        cboCondition.Items.Add(" 不包括 ")
        cboCondition.Items.Add(" 左包含 ")
        cboCondition.Items.Add(" 右包含 ")
        cboCondition.Items.Add(" 空值 ")
        cboCondition.Items.Add(" 非空 ")
        cboCondition.Items.Add(" 自定义 ")

        cboRelation.Items.Clear()
        ' The parenthesis marks at either end are what cmdOk reads to open and close groups.
        cboRelation.Items.Add(" and ")
        cboRelation.Items.Add(" and (")
        cboRelation.Items.Add(") and ")
        cboRelation.Items.Add(") and (")
        cboRelation.Items.Add(" or ")
        cboRelation.Items.Add(" or (")
        cboRelation.Items.Add(") or ")
        cboRelation.Items.Add(") or (")

        If cboResource.Items.Count > 0 Then
            ' Index 0 is the new-condition entry, so the list starts empty.
            cboResource.SelectedIndex = 0
        End If
        If cboField.Items.Count > 0 Then
            cboField.SelectedIndex = 0
        End If
        If cboCondition.Items.Count > 0 Then
            cboCondition.SelectedIndex = 0
        End If
        If cboRelation.Items.Count > 0 Then
            cboRelation.SelectedIndex = 0
        End If

        If cboField.Text <> "" Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If
        cmdDel.Enabled = False
        cmdOk.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from GetResourceValue's text. Each row takes the column count plus one
    ''' parts, for the Tag; four columns give five parts per row.
    ''' </summary>
    Private Sub PutResourceValue(ByVal Lvw As System.Windows.Forms.ListView, ByVal strResourceValue As String)
        Dim t As Integer
        Dim m As Integer

        Dim aryItem() As String
        With Lvw
            t = .Columns.Count + 1
            ' Splitting "{F}{}{Name}{ 等于 }{x}" on "}{" leaves "{F" and "x}" at the ends. The next
            ' two lines strip those braces to give F, "", Name, " 等于 ", x.
            aryItem = KhSplitstr(strResourceValue, New String() {"}{"}, True)
            aryItem(0) = aryItem(0).Replace("{", "")
            aryItem(aryItem.Length - 1) = aryItem(aryItem.Length - 1).Replace("}", "")
            .Items.Clear()
            Dim itmTemp As ListViewItem
            ' Only whole groups of t parts become rows; any leftover parts are ignored.
            For m = 0 To Math.Round(Math.Floor(aryItem.Length / t) - 1)
                itmTemp = New ListViewItem
                itmTemp.Tag = aryItem(m * t + 0)
                itmTemp.Text = aryItem(m * t + 1)
                Dim n As Integer
                For n = 2 To t - 1
                    itmTemp.SubItems.Add(aryItem(m * t + n))
                Next
                .Items.Add(itmTemp)
            Next
        End With
    End Sub

    Private Sub chcFieldValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles chcFieldValue.KeyPress
        ' Enter adds the row only when adding is allowed, then clears the value and moves focus to
        ' OK.
        If e.KeyChar = ChrW(Keys.Enter) And cmdAdd.Enabled = True Then
            cmdAdd_Click(sender, Nothing)
            chcFieldValue.Value = ""
            cmdOk.Focus()
        End If
    End Sub
End Class
