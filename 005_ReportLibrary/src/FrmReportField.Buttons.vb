' Handles the buttons of a settings dialog that edits three tables, one per tab: report header
' lines (tabHeader), report fields (tabField) and row-to-column entries (tabRowToCol). Up and Down
' never reorder rows directly; they swap or rotate the values in each table's order column, and
' the grid cursor is moved to follow the moved row. Apply and OK both require InputCheck to pass
' before PDApply writes the settings. Deleting a field that is neither calculated nor stateless
' also removes its column from the strSelectSql text. OK additionally adds global-parameter rows
' to tabObject, and both OK and Cancel dispose tabObject before closing. FieldCodeToName and
' FieldNameToCode translate comma-separated field lists between FieldCode and FieldNameAs by
' looking each item up in tabField.
Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的

    Private Sub CmdAppply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdAppply.Click
        ' Nothing is changed unless InputCheck passes. The settings are written by PDApply before
        ' pd.RePreview runs, so the preview is rebuilt from the values just applied.
        If InputCheck() Then
            Me.PDApply()
            Me.DialogResult = DialogResult.OK
            pd.RePreview()
        End If
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' tabObject is disposed here, as it is in cmdOk_Click, so both ways of leaving the dialog
        ' release it.
        Me.DialogResult = DialogResult.Cancel
        tabObject.Dispose()
        Me.Close()
    End Sub

    Private Sub cmdCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheck.Click
        ' Checking only runs on the Field tab. The confirmation message appears only when
        ' InputCheck returns True.
        If Me.TabSelect.SelectedIndex = Me.GetTabIndex("Field") Then
            If Me.InputCheck Then
                MessageBox.Show("检验完毕，在需要打印的项目内，别名没有重复. ", "设置", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub CmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDel.Click
        ' Each branch deletes the grid's current row through the DefaultView of the active tab's
        ' table. The Count guard prevents indexing into an empty view.
        If Me.TabSelect.SelectedIndex = Me.GetTabIndex("Header") AndAlso Me.tabHeader.DefaultView.Count > 0 Then
            tabHeader.DefaultView.Item(Me.grdHeader.CurrentRowIndex).Row.Delete()
        ElseIf Me.TabSelect.SelectedIndex = Me.GetTabIndex("Field") AndAlso Me.tabField.DefaultView.Count > 0 Then
            ' Rows whose FieldState is "计算" or empty are only deleted from tabField. The
            ' CurrentCellChanged handler is then called by hand so the form reacts to whichever
            ' row is now current.
            If Me.tabField.DefaultView.Item(Me.grdField.CurrentRowIndex).Item("FieldState").ToString = "计算" OrElse Me.tabField.DefaultView.Item(Me.grdField.CurrentRowIndex).Item("FieldState").ToString = "" Then
                tabField.DefaultView.Item(Me.grdField.CurrentRowIndex).Row.Delete()
                Me.grdField_CurrentCellChanged(Nothing, Nothing)
            Else
                Dim strDelField As String
                Dim arr_strDelField As String()
                Dim arr_chrDelField As Char()

                ' Any other field must also be cut out of strSelectSql. Its FieldCode is read
                ' here, before Row.Delete, because a deleted DataRow's current values can no
                ' longer be read.
                strDelField = Me.tabField.DefaultView.Item(Me.grdField.CurrentRowIndex).Item("FieldCode").ToString
                ' Line feed, carriage return and space are trimmed from both ends of the SQL text
                ' before the pattern is applied.
                ReDim arr_chrDelField(2)
                arr_chrDelField(0) = Chr(10)
                arr_chrDelField(1) = Chr(13)
                arr_chrDelField(2) = Chr(32)
                ReDim arr_strDelField(4)
                ' Only the first slot is filled, so the joined string is this pattern alone. It
                ' matches a leading space, comma or line break, then either "something.code" or
                ' "something code", or the bare code after spaces or commas, up to the next comma
                ' or "from". For example, with "select a.x, a.y from t" and code y, the text ",
                ' a.y " is replaced by " ", giving "select a.x from t".
                arr_strDelField(0) = "([\r\n\ ,])(([^,]*?[\.\ ]" & strDelField & ")|([\ ,]*?" & strDelField & "))[\r\n\ ]*?(?=,|from)"
                Me.strSelectSql = KHPublicLibrary.PublicString.KHReplacestr(Me.strSelectSql.Trim(arr_chrDelField), Join(arr_strDelField, ""), " ", True)
                ' Removing the first column leaves a comma behind. For example, "select a.y, a.x
                ' from t" becomes "select , a.x from t", and this pass turns it back into "select
                ' a.x from t".
                Me.strSelectSql = KHPublicLibrary.PublicString.KHReplacestr(Me.strSelectSql, "select ,", "select ", True)

                Me.tabField.DefaultView.Item(Me.grdField.CurrentRowIndex).Row.Delete()
            End If
        ElseIf Me.TabSelect.SelectedIndex = Me.GetTabIndex("RowToCol") AndAlso Me.tabRowToCol.DefaultView.Count > 0 Then
            ' Row-to-column rows are deleted without touching the SQL text.
            Me.tabRowToCol.DefaultView.Item(Me.grdRowToCol.CurrentRowIndex).Row.Delete()
        End If

    End Sub

    Private Sub cmdDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Dim rowTemp As DataRow
        ' If the next header row has a different HeaderPlace, the current row only takes over that
        ' place and the cursor stays put. Otherwise the two HeaderOrder values are swapped and the
        ' cursor moves down with the row.
        If (Me.TabSelect.SelectedIndex = Me.GetTabIndex("Header")) And (Me.grdHeader.CurrentRowIndex >= 0) And (Me.grdHeader.CurrentRowIndex < Me.tabHeader.Rows.Count - 1) Then
            Dim intTemp As Integer = Me.grdHeader.CurrentRowIndex
            With tabHeader.DefaultView.Item(intTemp).Row
                rowTemp = tabHeader.DefaultView.Item(intTemp + 1).Row
                If .Item("HeaderPlace").ToString <> rowTemp.Item("HeaderPlace").ToString Then
                    .Item("HeaderPlace") = rowTemp.Item("HeaderPlace").ToString

                Else
                    Dim strTemp As String = .Item("HeaderOrder").ToString
                    .Item("HeaderOrder") = rowTemp.Item("HeaderOrder").ToString
                    rowTemp.Item("HeaderOrder") = strTemp
                    Me.grdHeader.CurrentRowIndex = intTemp + 1
                End If
            End With

        ElseIf (Me.TabSelect.SelectedIndex = Me.GetTabIndex("Field")) And (Me.grdField.CurrentRowIndex >= 0) And (Me.grdField.CurrentRowIndex < Me.tabField.DefaultView.Count - 1) Then
            Dim intFrom As Integer = Me.grdField.CurrentRowIndex
            Dim intTo As Integer = Me.grdField.CurrentRowIndex + 1
            ' Inside one FieldGroup, the current row trades FieldOrder with a single later row.
            If tabField.DefaultView.Item(intFrom).Row.Item("FieldGroup").ToString = tabField.DefaultView.Item(intTo).Row.Item("FieldGroup").ToString Then
                Dim strOrderFrom As String = tabField.DefaultView.Item(intFrom).Row.Item("FieldOrder")
                ' For an unchecked row, intTo walks forward while the following row is checked. It
                ' stops just before the next unchecked row or at the last row. For example, if row
                ' 0 is unchecked, rows 1 and 2 are checked and row 3 is unchecked, the loop ends
                ' with rowTemp as row 2, so rows 0 and 2 swap orders.
                If tabField.DefaultView.Item(intFrom).Row.Item("FieldCheck").ToString.ToLower = "false" Then
                    '当前记录未选中时
                    Do While intTo <= tabField.DefaultView.Count - 1
                        rowTemp = tabField.DefaultView.Item(intTo).Row
                        If intTo + 1 > tabField.DefaultView.Count - 1 OrElse tabField.DefaultView.Item(intTo + 1).Row.Item("FieldCheck").ToString.ToLower = "false" Then
                            '提前退出条件：下一行为待插入，或最后一行。
                            Exit Do
                        End If
                        intTo += 1
                    Loop
                Else
                    '当前记录选中时
                    rowTemp = tabField.DefaultView.Item(intTo).Row

                End If
                '交换行顺序
                tabField.DefaultView.Item(intFrom).Row.Item("FieldOrder") = rowTemp.Item("FieldOrder")
                ' Only the two FieldOrder values are exchanged. Every row between them keeps its
                ' order.
                rowTemp.Item("FieldOrder") = strOrderFrom
                ' The cursor moves to the row whose order the current row took.
                Me.grdField.CurrentRowIndex = intTo
            Else
                ' The next row belongs to another group, so the current row is the last row of its
                ' group. The whole group is moved below the following group by rotating FieldOrder
                ' across both groups.
                Dim intGroupFromStar, intGroupToStar, intGroupToEnd As Integer
                '向上搜索分组首行起始行号
                intGroupFromStar = intFrom
                ' The loop walks up while the FieldGroup matches. A row with an empty group above
                ' the current row also stops it, so each empty-group row counts as a group of its
                ' own. If the search passes row 0, the group starts at 0.
                Do While intGroupFromStar >= 0
                    If ((Len(tabField.DefaultView.Item(intGroupFromStar).Row.Item("FieldGroup").ToString) = 0) And (intGroupFromStar < intFrom)) _
                        Or (tabField.DefaultView.Item(intGroupFromStar).Row.Item("FieldGroup").ToString <> tabField.DefaultView.Item(intFrom).Row.Item("FieldGroup").ToString) Then
                        Exit Do
                    End If
                    intGroupFromStar -= 1
                Loop
                ' intGroupToStar is the first row of the current row's group.
                intGroupToStar = intGroupFromStar + 1

                '向下搜索分组末的下一行行号。
                intGroupToEnd = tabField.DefaultView.Count - 1
                ' The downward search reuses the same rules, measured against row intFrom + 1.
                ' intGroupToEnd first serves as the loop bound and is then set to the last row of
                ' the following group.
                intGroupFromStar = intTo '始行号暂用下一分组的行号变量
                Do While intGroupFromStar <= intGroupToEnd
                    If ((Len(tabField.DefaultView.Item(intGroupFromStar).Row.Item("FieldGroup").ToString) = 0) And (intGroupFromStar > intFrom + 1)) _
                        Or (tabField.DefaultView.Item(intGroupFromStar).Row.Item("FieldGroup").ToString <> tabField.DefaultView.Item(intFrom + 1).Row.Item("FieldGroup").ToString) Then
                        Exit Do
                    End If
                    intGroupFromStar += 1
                Loop
                intGroupToEnd = intGroupFromStar - 1

                '取得分组内全字段的行号和值。
                Dim arr_rowTemp(intGroupToEnd - intGroupToStar) As DataRow
                Dim arr_strOrderFrom(intGroupToEnd - intGroupToStar) As String
                ' The rows and their FieldOrder values are copied first, so every value is read
                ' before any is overwritten by the rotation.
                For intGroupFromStar = intGroupToStar To intGroupToEnd
                    arr_rowTemp(intGroupFromStar - intGroupToStar) = tabField.DefaultView.Item(intGroupFromStar).Row
                    arr_strOrderFrom(intGroupFromStar - intGroupToStar) = tabField.DefaultView.Item(intGroupFromStar).Row.Item("FieldOrder")
                Next

                '交换行顺序
                For intGroupFromStar = 0 To (intGroupToEnd - intGroupToStar)
                    ' With k = intFrom + 1 - intGroupToStar (the size of the current group), the
                    ' row at position (i + k) mod N receives the i-th order. For example, if the
                    ' current group is rows 3–4 and the next group is rows 5–7, then rows 5, 6 and
                    ' 7 take the orders of rows 3, 4 and 5, and rows 3 and 4 take the orders of
                    ' rows 6 and 7.
                    arr_rowTemp((intGroupFromStar + intFrom + 1 - intGroupToStar) Mod (intGroupToEnd - intGroupToStar + 1)).Item("FieldOrder") = arr_strOrderFrom(intGroupFromStar)
                Next
                ' The current row, which was last in its group, ends up at intGroupToEnd.
                Me.grdField.CurrentRowIndex = intGroupToEnd
            End If
            ' AcceptChanges commits the order edits so every row's RowState returns to Unchanged.
            tabField.AcceptChanges()

        ElseIf Me.TabSelect.SelectedIndex = Me.GetTabIndex("RowToCol") AndAlso (Me.grdRowToCol.CurrentRowIndex >= 0) AndAlso (Me.grdRowToCol.CurrentRowIndex < Me.tabRowToCol.DefaultView.Count - 1) Then
            Dim intTemp As Integer = Me.grdRowToCol.CurrentRowIndex
            With tabRowToCol.DefaultView.Item(intTemp).Row
                rowTemp = tabRowToCol.DefaultView.Item(intTemp + 1).Row
                ' Row-to-column entries only swap RowToColOrder with a neighbour that has the same
                ' RowToColCode, so rows never cross into another code.
                If .Item("RowToColCode").ToString = rowTemp.Item("RowToColCode").ToString Then
                    Dim strTemp As String = .Item("RowToColOrder").ToString
                    .Item("RowToColOrder") = rowTemp.Item("RowToColOrder").ToString
                    rowTemp.Item("RowToColOrder") = strTemp
                    Me.grdRowToCol.CurrentRowIndex = intTemp + 1
                End If
            End With
        End If

    End Sub

    Private Sub cmdNewField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewField.Click
        ' The button is disabled and blnNewField is cleared, so this fires only once while the
        ' Field tab is active.
        If Me.TabSelect.SelectedIndex = Me.GetTabIndex("Field") And Me.blnNewField Then
            Me.cmdNewField.Enabled = False
            Me.blnNewField = False
        End If
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        Dim blnAutoAddParameter As Boolean = False
        ' OK follows the same validate-then-PDApply order as Apply. It then scans the header rows
        ' for global parameters before closing.
        If Not Me.InputCheck Then Exit Sub
        Me.PDApply()
        Me.DialogResult = DialogResult.OK
        '自动添加全局参数
        If Not tabObject Is Nothing Then
            Dim j As Integer
            For j = 0 To tabHeader.DefaultView.Count - 1
                Dim strRowName As String = tabHeader.DefaultView.Item(j).Item("HeaderExpressions").ToString
                Dim strRowText As String = tabHeader.DefaultView.Item(j).Item("HeaderContent").ToString
                ' A row qualifies when its expression starts with "[+", its content is changed by
                ' KHShared.KHReplaceVariable using pd.PageParameterTable, and no tabObject row has
                ' an ObjectName equal to the expression without its first two characters and its
                ' last one. For example, "[+abc]" is checked against "abc".
                If strRowName.StartsWith("[+") AndAlso strRowText <> KHShared.KHReplaceVariable(strRowText, pd.PageParameterTable) AndAlso tabObject.Select("ObjectName='" & strRowName.Substring(2, Len(strRowName) - 3) & "'").Length = 0 Then
                    '找到"["+..  ....",找到")"。表明是未作变词赋值的控制行
                    Dim intColIndex As Integer = strRowText.IndexOf(":")
                    ' A full-width colon is accepted when no ASCII colon is found.
                    If intColIndex < 0 Then intColIndex = strRowText.IndexOf("："c)
                    Dim m As Integer = strRowText.IndexOf("{=")
                    Dim n As Integer = strRowText.IndexOf("}")
                    ' The colon must come after position 0 and before "{=", with at least one
                    ' character between "{=" and "}". For example, "Date:{=d1}" gives colon 4, m 5
                    ' and n 9, so the code is "{=d1}" and the name is "Date".
                    If (0 < intColIndex) And (intColIndex < m) And ((m + 2) < n) Then
                        strRowName = strRowText.Substring(m, n - m + 1)
                        Dim strParamName As String = strRowText.Substring(0, intColIndex)
                        ' A new object row is only added when no existing ObjectCode equals the
                        ' lowercased code.
                        If tabObject.Select("ObjectCode='" & strRowName.ToLower & "'").Length = 0 Then
                            ' The new row stores the code in its original case and the whole
                            ' header content as its value.
                            Dim rowTemp As DataRow = tabObject.NewRow
                            rowTemp.Item("Functionid") = "0"
                            rowTemp.Item("ObjectType") = "全局参数"
                            rowTemp.Item("ObjectCode") = strRowName
                            rowTemp.Item("ObjectName") = strParamName
                            rowTemp.Item("ObjectValue") = strRowText
                            tabObject.Rows.Add(rowTemp)
                            blnAutoAddParameter = True
                        End If
                    End If
                End If
            Next
            If blnAutoAddParameter Then
            End If
        End If
        ' tabObject is disposed after any new rows have been added to it.
        tabObject.Dispose()
        Me.Close()
    End Sub

    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Dim rowTemp As DataRow
        ' This mirrors the Down logic for header lines, moving toward the previous row instead.
        If (Me.TabSelect.SelectedIndex = Me.GetTabIndex("Header")) AndAlso (Me.grdHeader.CurrentRowIndex > 0) AndAlso (Me.grdHeader.CurrentRowIndex <= Me.tabHeader.Rows.Count - 1) Then
            Dim intTemp As Integer = Me.grdHeader.CurrentRowIndex
            With tabHeader.DefaultView.Item(intTemp).Row
                rowTemp = tabHeader.DefaultView.Item(intTemp - 1).Row
                If .Item("HeaderPlace").ToString <> rowTemp.Item("HeaderPlace").ToString Then
                    .Item("HeaderPlace") = rowTemp.Item("HeaderPlace").ToString
                Else
                    Dim strTemp As String = .Item("HeaderOrder").ToString
                    .Item("HeaderOrder") = rowTemp.Item("HeaderOrder").ToString
                    rowTemp.Item("HeaderOrder") = strTemp
                    Me.grdHeader.CurrentRowIndex = intTemp - 1
                End If
            End With

        ElseIf (Me.TabSelect.SelectedIndex = Me.GetTabIndex("Field")) AndAlso (Me.grdField.CurrentRowIndex > 0) AndAlso (Me.grdField.CurrentRowIndex <= Me.tabField.Rows.Count - 1) Then
            Dim intTo As Integer
            Dim intGroupFromStar, intGroupToStar, intGroupToEnd As Integer
            Dim intFrom As Integer = Me.grdField.CurrentRowIndex
            ' Within the same group, the row simply swaps FieldOrder with the row above and the
            ' cursor follows it.
            If tabField.DefaultView.Item(intFrom).Row.Item("FieldGroup").ToString = tabField.DefaultView.Item(intFrom - 1).Row.Item("FieldGroup").ToString Then
                rowTemp = tabField.DefaultView.Item(intFrom - 1).Row
                Dim strOrderFrom As String = tabField.DefaultView.Item(intFrom).Row.Item("FieldOrder")
                tabField.DefaultView.Item(intFrom).Row.Item("FieldOrder") = rowTemp.Item("FieldOrder")
                rowTemp.Item("FieldOrder") = strOrderFrom
                Me.grdField.CurrentRowIndex = intFrom - 1
            Else
                ' The previous row is in another group, so the current row is the first row of its
                ' group. The search walks up through the previous group using the same empty-group
                ' rule as the Down button.
                intTo = Me.grdField.CurrentRowIndex
                '向上搜索分组首行起始行号
                intTo -= 1
                Do While intTo >= 0
                    If ((Len(tabField.DefaultView.Item(intTo).Row.Item("FieldGroup").ToString) = 0) And (intTo < Me.grdField.CurrentRowIndex - 1)) _
                        Or (tabField.DefaultView.Item(intTo).Row.Item("FieldGroup").ToString <> tabField.DefaultView.Item(Me.grdField.CurrentRowIndex - 1).Row.Item("FieldGroup").ToString) Then
                        Exit Do
                    End If
                    intTo -= 1
                Loop
                ' intGroupFromStar is the first row of the previous group.
                intGroupFromStar = intTo + 1

                '向下搜索分组末的下一行行号。
                intGroupToEnd = tabField.DefaultView.Count - 1
                ' The search then walks down from the current row to find where its own group
                ' ends.
                intTo = intFrom '始行号暂用上一分组的行号变量
                Do While intTo <= intGroupToEnd
                    If ((Len(tabField.DefaultView.Item(intTo).Row.Item("FieldGroup").ToString) = 0) And (intTo > intFrom)) _
                        Or (tabField.DefaultView.Item(intTo).Row.Item("FieldGroup").ToString <> tabField.DefaultView.Item(intFrom).Row.Item("FieldGroup").ToString) Then
                        Exit Do
                    End If
                    intTo += 1
                Loop
                ' Despite its name, intGroupToStar here holds the last row of the current group.
                intGroupToStar = intTo - 1

                '取得分组内全字段的行号和值。
                Dim arr_rowTemp(intGroupToStar - intGroupFromStar) As DataRow
                Dim arr_strOrderFrom(intGroupToStar - intGroupFromStar) As String
                For intTo = intGroupFromStar To intGroupToStar
                    arr_rowTemp(intTo - intGroupFromStar) = tabField.DefaultView.Item(intTo).Row
                    arr_strOrderFrom(intTo - intGroupFromStar) = tabField.DefaultView.Item(intTo).Row.Item("FieldOrder")
                Next

                '交换行顺序
                For intTo = 0 To (intGroupToStar - intGroupFromStar)
                    ' With k = intFrom - intGroupFromStar (the size of the previous group), the
                    ' current group takes the first orders. For example, if the previous group is
                    ' rows 2–3 and the current group is rows 4–5, rows 4 and 5 get the orders of
                    ' rows 2 and 3, and rows 2 and 3 get the orders of rows 4 and 5.
                    arr_rowTemp((intTo + intFrom - intGroupFromStar) Mod (intGroupToStar - intGroupFromStar + 1)).Item("FieldOrder") = arr_strOrderFrom(intTo)
                Next
                ' The current row, which was first in its group, now sits at intGroupFromStar.
                Me.grdField.CurrentRowIndex = intGroupFromStar
            End If
            tabField.AcceptChanges()
            '将选中项上移至顶端
            intGroupToEnd = Me.grdField.CurrentRowIndex
            ' A checked row then jumps over any unchecked rows directly above it, ignoring groups,
            ' until it sits just below the nearest checked row or at row 0.
            If (intGroupToEnd > 0) And (tabField.DefaultView.Item(intGroupToEnd).Item("FieldCheck") = "True") Then
                intTo = intGroupToEnd - 1
                Do While intTo >= 0
                    If tabField.DefaultView.Item(intTo).Item("FieldCheck") = "True" Then
                        Exit Do
                    End If
                    intTo -= 1
                Loop
                intGroupFromStar = intTo + 1
                ' The rotation only runs when at least one unchecked row lies between the current
                ' row and the checked row above it.
                If intGroupToEnd > intGroupFromStar Then
                    '取得分组内全字段的行号和值。
                    Dim arr_rowTemp(intGroupToEnd - intGroupFromStar) As DataRow
                    Dim arr_strOrderFrom(intGroupToEnd - intGroupFromStar) As String
                    For intTo = intGroupFromStar To intGroupToEnd
                        arr_rowTemp(intTo - intGroupFromStar) = tabField.DefaultView.Item(intTo).Row
                        arr_strOrderFrom(intTo - intGroupFromStar) = tabField.DefaultView.Item(intTo).Row.Item("FieldOrder")
                    Next

                    '交换行顺序
                    For intTo = 0 To (intGroupToEnd - intGroupFromStar)
                        ' The last row of the span takes the first order and every other row
                        ' shifts down one place. For example, if row 0 is checked, rows 1–2 are
                        ' unchecked and row 3 is checked, row 3 takes row 1's order, row 1 takes
                        ' row 2's order, and row 2 takes row 3's order.
                        arr_rowTemp((intTo + intGroupToEnd - intGroupFromStar) Mod (intGroupToEnd - intGroupFromStar + 1)).Item("FieldOrder") = arr_strOrderFrom(intTo)
                    Next
                    Me.grdField.CurrentRowIndex = intGroupFromStar
                    tabField.AcceptChanges()
                End If
            End If
        ElseIf Me.TabSelect.SelectedIndex = Me.GetTabIndex("RowToCol") AndAlso (Me.grdRowToCol.CurrentRowIndex > 0) AndAlso (Me.grdRowToCol.CurrentRowIndex <= Me.tabRowToCol.Rows.Count - 1) Then
            ' This mirrors the Down logic for row-to-column entries, moving toward the previous
            ' row instead.
            Dim intTemp As Integer = Me.grdRowToCol.CurrentRowIndex
            With tabRowToCol.DefaultView.Item(intTemp).Row
                rowTemp = tabRowToCol.DefaultView.Item(intTemp - 1).Row
                If .Item("RowToColCode").ToString = rowTemp.Item("RowToColCode").ToString Then
                    Dim strTemp As String = .Item("RowToColOrder").ToString
                    .Item("RowToColOrder") = rowTemp.Item("RowToColOrder").ToString
                    rowTemp.Item("RowToColOrder") = strTemp
                    Me.grdRowToCol.CurrentRowIndex = intTemp - 1
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' components is only disposed on an explicit dispose, before the base form is released.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Field转换器。将以代码表示的Field代码转换为由中文名及序号表示的Field内容。
    ''' </summary>
    ''' <returns>Field中文内容</returns>
    Private Function FieldCodeToName(ByVal strCode As String) As String
        ' Each comma-separated item is translated from code form to alias form and appended to the
        ' result, with a comma between items.
        Dim strFieldName As String = "", intField As Integer = 0
        Dim strTemp As String
        ' KhSubstr is called with a position counter that starts at 1, and the loop ends when it
        ' returns False.
        Do While KHPublicLibrary.PublicString.KhSubstr(strCode, ",", strTemp, intField + 1)
            Dim chrCutChar() As Char
            Dim intTemp As Integer
            Dim strFieldAnnotation, strFieldAs, strFieldSetup As String
            Dim arrTabField() As DataRow
            Dim strSplitChar() As String

            ' Spaces and then square brackets are trimmed, so "[f1]" is looked up as "f1" and the
            ' brackets do not appear in the output.
            ReDim chrCutChar(1)
            chrCutChar(0) = Chr(91)
            chrCutChar(1) = Chr(93)
            strTemp = strTemp.Trim.Trim(chrCutChar)
            If Len(strTemp) > 0 Then
                ' Text after the first "=" becomes a second field to translate. A trailing "="
                ' leaves that part empty.
                intTemp = strTemp.IndexOf("=")
                If intTemp >= 0 Then
                    If intTemp < strTemp.Length - 1 Then
                        strFieldSetup = strTemp.Substring(intTemp + 1)
                    Else
                        strFieldSetup = ""
                    End If
                    strTemp = strTemp.Substring(0, intTemp)
                Else
                    strFieldSetup = ""
                End If

                ' The annotation keeps its colon, so it can be appended back unchanged.
                intTemp = strTemp.IndexOf(":")
                If intTemp >= 0 Then
                    strFieldAs = strTemp.Substring(0, intTemp)
                    strFieldAnnotation = strTemp.Substring(intTemp)
                Else
                    strFieldAs = strTemp
                    strFieldAnnotation = ""
                End If
                ReDim strSplitChar(4)
                strSplitChar(0) = "FieldSource='' and (FieldCode='"
                strSplitChar(1) = strFieldAs
                strSplitChar(2) = "' or FieldName='"
                strSplitChar(3) = strFieldAs
                strSplitChar(4) = "')"
                ' Only rows with an empty FieldSource are searched, matching either FieldCode or
                ' FieldName. If nothing matches, the text is kept as it was.
                arrTabField = tabField.Select(Join(strSplitChar, ""))
                If Not (arrTabField Is Nothing) AndAlso (arrTabField.Length > 0) Then
                    strFieldAs = arrTabField(0).Item("FieldNameAs").ToString
                End If
                ' For example, "[f1:x=f2]" becomes "Name1:x=Name2" when f1 and f2 map to the
                ' aliases Name1 and Name2. An item that is empty after trimming adds nothing, not
                ' even a comma.
                strFieldName = strFieldName & IIf(Len(strFieldName) = 0, "", ",") & strFieldAs & strFieldAnnotation
                If Len(strFieldSetup) > 0 Then

                    ReDim strSplitChar(4)
                    strSplitChar(0) = "FieldSource='' and (FieldCode='"
                    strSplitChar(1) = strFieldSetup
                    strSplitChar(2) = "' or FieldName='"
                    strSplitChar(3) = strFieldSetup
                    strSplitChar(4) = "')"
                    arrTabField = tabField.Select(Join(strSplitChar, ""))
                    If Not (arrTabField Is Nothing) AndAlso (arrTabField.Length > 0) Then
                        strFieldSetup = arrTabField(0).Item("FieldNameAs").ToString
                    End If
                    strFieldName = strFieldName & "=" & strFieldSetup
                End If
            End If
            intField += 1
            ' The loop is capped, so the result is returned after the 1001st item even if more
            ' remain.
            If intField > 1000 Then
                Return strFieldName
            End If
        Loop
        Return strFieldName
    End Function

    ''' <summary>
    ''' Field转换器。将由中文名表示的Field内容转换为以代码表示的Field代码串。
    ''' </summary>
    ''' <returns>Field代码串</returns>
    Private Function FieldNameToCode(ByVal strName As String) As String
        ' This is the reverse of FieldCodeToName: each item is looked up by FieldNameAs or
        ' FieldName and replaced with its FieldCode.
        Dim strFieldCode As String = "", intField As Integer = 0
        Dim strTemp As String
        Do While KHPublicLibrary.PublicString.KhSubstr(strName, ",", strTemp, intField + 1)
            Dim intTemp As Integer
            Dim strFieldName, strFieldAnnotation, strFieldSetup As String
            Dim arrTabField() As DataRow
            Dim strSplitChar() As String
            ' Only spaces are trimmed here. Square brackets are kept as part of the name.
            strTemp = strTemp.Trim
            If Len(strTemp) > 0 Then
                intTemp = strTemp.IndexOf("=")
                If intTemp >= 0 Then
                    If intTemp < strTemp.Length - 1 Then
                        strFieldSetup = strTemp.Substring(intTemp + 1)
                    Else
                        strFieldSetup = ""
                    End If
                    strTemp = strTemp.Substring(0, intTemp)
                Else
                    strFieldSetup = ""
                End If

                intTemp = strTemp.IndexOf(":")
                If intTemp >= 0 Then
                    strFieldName = strTemp.Substring(0, intTemp)
                    strFieldAnnotation = strTemp.Substring(intTemp)
                Else
                    strFieldName = strTemp
                    strFieldAnnotation = ""
                End If
                ReDim strSplitChar(4)
                strSplitChar(0) = "FieldSource='' and (FieldNameAs='"
                strSplitChar(1) = strFieldName
                strSplitChar(2) = "' or FieldName='"
                strSplitChar(3) = strFieldName
                strSplitChar(4) = "')"
                ' As in FieldCodeToName, only rows with an empty FieldSource are searched, and an
                ' unmatched name is copied through unchanged.
                arrTabField = tabField.Select(Join(strSplitChar, ""))
                If Not (arrTabField Is Nothing) AndAlso (arrTabField.Length > 0) Then
                    strFieldName = arrTabField(0).Item("FieldCode").ToString
                End If
                ' The annotation and any "=" part are rebuilt in the same layout as the input.
                strFieldCode = strFieldCode & IIf(Len(strFieldCode) = 0, "", ",") & strFieldName & strFieldAnnotation
                If Len(strFieldSetup) > 0 Then

                    ReDim strSplitChar(4)
                    strSplitChar(0) = "FieldSource='' and (FieldNameAs='"
                    strSplitChar(1) = strFieldSetup
                    strSplitChar(2) = "' or FieldName='"
                    strSplitChar(3) = strFieldSetup
                    strSplitChar(4) = "')"
                    arrTabField = tabField.Select(Join(strSplitChar, ""))
                    If Not (arrTabField Is Nothing) AndAlso (arrTabField.Length > 0) Then
                        strFieldSetup = arrTabField(0).Item("FieldCode").ToString
                    End If
                    strFieldCode = strFieldCode & "=" & strFieldSetup
                End If
            End If
            intField += 1
            ' The same cap applies: at most 1001 items are converted.
            If intField > 1000 Then
                Return strFieldCode
            End If
        Loop
        Return strFieldCode
    End Function

End Class
