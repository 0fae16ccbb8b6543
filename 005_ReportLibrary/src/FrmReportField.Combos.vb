' Handles header rows and the check-combo field pickers of the report-field form.
' CboSelectedIndexChanged writes the chosen header text into the current header row and works out
' its display content through pd, or by lookup in tabObject or pd.PageParameterTable when the text
' carries a "[=" or "[?" marker. The shared DropDownShown handler rebuilds a picker's node list
' from tabField with a filter chosen by picker name. Several of those filters read
' chcGridTotalFields or chcGridSortFields, so those two pickers limit what later pickers offer.
' ValueChanged tidies each picker's comma list, and cmdAdd_Click appends a row to the header or
' field table of the active tab page.
Imports KHDataLibrary.Shared
Imports KHPublicLibrary
Imports System.ComponentModel
Imports KHDataLibrary
Imports System.Windows.Forms

Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

    Public blnNewField As Boolean = False
    '报表字段表
    Dim tabField As New DataTable
    ''' <summary>
    ''' Header rows shown in grdHeader; the handlers reach them through DefaultView, indexed by the
    ''' grid's current row.
    ''' </summary>
    Dim tabHeader As New DataTable
    Dim tabRowToCol As New DataTable
    ''' <summary>
    ''' Lookup rows for "[=" header expressions: Objectname is matched and ObjectValue gives the
    ''' displayed content.
    ''' </summary>
    Dim tabObject As New DataTable
    Private blnRunOne As Boolean = False

#Region "表头构造"
    ''' <summary>
    ''' Stores the combo's text as the current header row's expression and derives its
    ''' HeaderContent.
    ''' </summary>
    Private Sub CboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        i = grdHeader.CurrentRowIndex
        ' With no current row, or an index past the view's rows, nothing is edited.
        If i < 0 Or i > tabHeader.DefaultView.Count - 1 Then
            Exit Sub
        End If

        '表头内容
        If sender.text.IndexOf("[=") < 0 AndAlso sender.text.IndexOf("[?") < 0 AndAlso sender.text.IndexOf("[+") < 0 Then
            ' Text with none of the markers is plain: its content comes from KHReplaceVariable
            ' with pd.PageParameterTable, then pd.HeaderFooterNameToCode, then
            ' pd.HeaderFooterCodeToValue.
            tabHeader.DefaultView.Item(i).Row.BeginEdit()
            tabHeader.DefaultView.Item(i).Item("HeaderExpressions") = sender.text
            tabHeader.DefaultView.Item(i).Item("HeaderContent") = pd.HeaderFooterCodeToValue(pd.HeaderFooterNameToCode(KHReplaceVariable(sender.text, pd.PageParameterTable)))
            tabHeader.DefaultView.Item(i).Row.EndEdit()
            Exit Sub
        End If

        ' The system-parameter lookup below is reached only when tabObject has rows.
        If tabObject.Rows().Count > 0 Then
            ' Matches the whole text against "[=" & Objectname & "]", so Objectname Title matches
            ' exactly "[=Title]"; quotes are doubled to keep the filter literal valid.
            Dim RowA() As DataRow = tabObject.Select("'[='+Objectname+']'='" & sender.text.ToString.Replace("'", "''") & "'")
            '取实体参数
            If RowA.Length = 1 Then
                ' Only a single match is used; zero or several matches fall through to the
                ' system-parameter lookup.
                tabHeader.DefaultView.Item(i).Row.BeginEdit()
                tabHeader.DefaultView.Item(i).Item("HeaderExpressions") = sender.text
                tabHeader.DefaultView.Item(i).Item("HeaderContent") = RowA(0).Item("ObjectValue").ToString
                tabHeader.DefaultView.Item(i).Row.EndEdit()
            Else
                If Not pd.PageParameterTable Is Nothing Then
                    RowA = pd.PageParameterTable.Select("'[?'+Objectname+']'='" & sender.text.ToString.Replace("'", "''") & "'")
                    '取系统参数
                    If RowA.Length = 1 Then
                        tabHeader.DefaultView.Item(i).Row.BeginEdit()
                        tabHeader.DefaultView.Item(i).Item("HeaderExpressions") = sender.text
                        ' System parameters show as "ObjectName: ObjectCode" rather than a value.
                        tabHeader.DefaultView.Item(i).Item("HeaderContent") = RowA(0).Item("ObjectName").ToString & ": " & RowA(0).Item("ObjectCode").ToString
                        tabHeader.DefaultView.Item(i).Row.EndEdit()
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Refills the dropped-down picker with tabField aliases allowed by a filter chosen from the
    ''' picker's name.
    ''' </summary>
    Private Sub chcGridTotalFields_DropDownShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles chcGridTotalFields.DropDownShown, chcGridChineseField.DropDownShown, chcGridSortFields.DropDownShown, chcGridStatisticsFields.DropDownShown, chcGridSumFields.DropDownShown, chcGridPaginationFields.DropDownShown, chcGridRowToColFields.DropDownShown
        '本列类型不等于Byte[] and 列来源为空
        Dim strFilter As String
        Dim chcG As KHCSharpLibrary.Combos.CheckCombo
        chcG = sender
        Select Case chcG.Name
            Case "chcGridTotalFields" : strFilter = "FieldSource='' and FieldType<>'Byte[]'"
            Case "chcGridChineseField"

                '为空则不允许选择
                Dim strC() As String
                Dim intC As Integer
                Dim ValueQ() As Char = {","}
                ' The Chinese-field list is limited to names already in chcGridTotalFields; "A, B"
                ' gives "FieldSource='' and (FieldNameAs='A' or FieldNameAs='B')".
                strC = chcGridTotalFields.Value.Split(ValueQ)
                '列名1 or 列名2
                strFilter = ""
                For intC = 0 To strC.Length - 1
                    strC(intC) = LTrim(Trim(strC(intC)))
                    If Len(strC(intC)) > 0 Then
                        strFilter = strFilter & IIf(Len(strFilter) = 0, "", " or ") & "FieldNameAs='" & strC(intC) & "'"
                    End If
                Next
                ' With no names chosen, the filter matches only rows with an empty alias.
                If strFilter = "" Then strFilter = "FieldNameAs=''"
                strFilter = "FieldSource='' and (" & strFilter & ")"

            Case "chcGridSortFields"
                '本列类型不等于Byte[] and 列来源为空
                strFilter = "FieldSource='' and FieldType<>'Byte[]' and (FieldSource='' or FieldCheck=True)"
            Case "chcGridStatisticsFields", "chcGridSumFields", "chcGridPaginationFields"
                ' Statistics and sum pickers need total fields chosen first; pagination does not.
                If (chcG.Name = "chcGridStatisticsFields" Or chcG.Name = "chcGridSumFields") And Len(Trim(chcGridTotalFields.Value)) = 0 Then
                    strFilter = "FieldNameAs=''"
                Else
                    Dim bln As Boolean
                    ' bln is set when the picker's own trimmed value ends in "=".
                    If Len(LTrim(Trim(chcG.Value))) = 0 Then
                        bln = False
                    ElseIf LTrim(Trim(chcG.Value)).Substring(Len(LTrim(Trim(chcG.Value))) - 1, 1) = "=" Then
                        bln = True
                    Else
                        bln = False
                    End If
                    If bln Then
                        ' A trailing "=" opens the full own-source list instead of the sort-field
                        ' subset.
                        strFilter = "FieldSource='' and FieldType<>'Byte[]' and (FieldSource='' or FieldCheck=True)"
                    Else
                        Dim strC() As String
                        Dim intC As Integer
                        Dim ValueQ() As Char = {","}
                        ' Otherwise only names already chosen in chcGridSortFields are offered,
                        ' built as in the Chinese-field case.
                        strC = chcGridSortFields.Value.Split(ValueQ)
                        '列名1 or 列名2
                        strFilter = ""
                        For intC = 0 To strC.Length - 1
                            strC(intC) = LTrim(Trim(strC(intC)))
                            If Len(strC(intC)) > 0 Then
                                strFilter = strFilter & IIf(Len(strFilter) = 0, "", " or ") & "FieldNameAs='" & strC(intC) & "'"
                            End If
                        Next
                        If strFilter = "" Then strFilter = "FieldNameAs=''"
                        strFilter = "FieldSource='' and (" & strFilter & ")"
                    End If
                End If
            Case "chcGridRowToColFields"
                ' Row-to-column fields also need total fields chosen first.
                If Len(Trim(chcGridTotalFields.Value)) = 0 Then
                    strFilter = "FieldNameAs=''"
                Else
                    strFilter = "FieldSource='' and FieldType<>'Byte[]' and (FieldSource='' or FieldCheck=True)"
                End If
        End Select

        ' Matching fields are listed in FieldOrder.
        Dim RowP() As DataRow = tabField.Select(strFilter, "FieldOrder")
        ' Nodes are cleared on each drop-down, so the list follows the current values of the other
        ' pickers.
        chcG.ClearAllNodes()
        '只读状态，只能选择已有内容
        If chcG.ReadOnly Then
            '把已有内容加入到节点中，并选中
            Dim i As Integer
            Dim intC As Integer
            Dim strRC As String = ""
            Dim strC() As String
            Dim strN As String
            Dim ValueQ() As Char = {","}
            strC = chcG.Value.Split(ValueQ)
            ' In read-only mode, current values that still pass the filter are added first,
            ' checked and in value order; strRC collects them and replaces Value, so values that
            ' no longer match are dropped.
            For i = 0 To strC.Length - 1
                strN = strC(i).Trim
                For intC = 0 To RowP.Length - 1
                    Dim RowC As DataRow = RowP(intC)
                    If RowC.Item("FieldNameAs").ToString.Trim = strN Then
                        chcG.TreeDropDown.Nodes.Add(strN)
                        chcG.TreeDropDown.Nodes(chcG.TreeDropDown.Nodes.Count - 1).Checked = True
                        strRC = strRC & IIf(strRC = "", "", ",") & strN
                        Exit For
                    End If
                Next
            Next
            '将其余内容加入到节点中
            For i = 0 To RowP.Length - 1
                Dim RowC As DataRow = RowP(i)
                strN = RowC.Item("FieldNameAs").ToString
                If Array.IndexOf(strC, strN) = -1 Then
                    ' The remaining filtered aliases are then added unchecked after the kept ones.
                    chcG.TreeDropDown.Nodes.Add(strN)
                End If
            Next
            chcG.Value = strRC
        Else
            Dim i As Integer
            For i = 0 To RowP.Length - 1
                Dim RowC As DataRow = RowP(i)
                ' When editable, every filtered alias is added unchecked.
                chcG.TreeDropDown.Nodes.Add(RowC.Item("FieldNameAs").ToString)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Normalizes a picker's list: " A, B=, C " becomes "A,B=C" after the trim, the ", " removal
    ''' and the "=," removal.
    ''' </summary>
    Private Sub chcGridTotalFields_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chcGridTotalFields.ValueChanged, chcGridChineseField.ValueChanged, chcGridSortFields.ValueChanged, chcGridStatisticsFields.ValueChanged, chcGridSumFields.ValueChanged, chcGridPaginationFields.ValueChanged, chcGridRowToColFields.ValueChanged
        Dim chc As KHCSharpLibrary.Combos.CheckCombo
        chc = sender
        chc.Value = chc.Value.Trim
        chc.Value = chc.Value.Replace(", ", ",")
        chc.Value = chc.Value.Replace("=,", "=")
    End Sub
    ''' <summary>
    ''' Adds a row to the table of the active tab page.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        '新增按钮，检查页签和焦点
        Dim Row As DataRow
        If TabSelect.SelectedIndex = GetTabIndex("Header") Then
            Row = tabHeader.NewRow
            If tabHeader.Rows.Count = 0 Then
                ' Str puts a leading space before positive numbers, so the first header gets order
                ' " 1001" and is placed in the page header.
                Row("HeaderOrder") = Str(1000 + tabHeader.Rows.Count + 1)
                Row("HeaderPlace") = "页头"
            Else
                ' Later rows take the last view row's order plus one (Val skips the leading space)
                ' and copy its place.
                Row("HeaderOrder") = Str(Val(tabHeader.DefaultView.Item(tabHeader.Rows.Count - 1).Item("HeaderOrder").ToString) + 1)
                Row("HeaderPlace") = tabHeader.DefaultView.Item(tabHeader.Rows.Count - 1).Item("HeaderPlace").ToString
            End If

            ' Pre-fills the first header name whose value is not "…" and that no existing row uses
            ' as its expression.
            If Not pd.HeaderFooterFieldNameA Is Nothing Then
                For varI As Integer = 0 To pd.HeaderFooterFieldNameA.Length - 1 '报表页头文本
                    If pd.HeaderFooterFieldValueA(varI).ToString <> "…" Then
                        Dim varStr As String = pd.HeaderFooterFieldNameA(varI)
                        Dim varRows() As DataRow = tabHeader.Select("HeaderExpressions='" & varStr & "'")
                        '尚未使用的页头才自动填入，以减少操作，省时间
                        If varRows.Length = 0 Then
                            Row("HeaderExpressions") = varStr
                            Row("HeaderContent") = pd.HeaderFooterCodeToValue(pd.HeaderFooterNameToCode(KHReplaceVariable(varStr, pd.PageParameterTable)))
                            Exit For    '自动填入一个
                        End If
                    End If
                Next
            End If

            ' While the list takes no new rows, Mono's DataGrid keeps no row for an empty one, and
            ' the first item added made it throw inside and stop moving its current row.
            tabHeader.DefaultView.AllowNew = True
            tabHeader.Rows.Add(Row)
            tabHeader.DefaultView.AllowNew = False
            ' Moves the grid to the last row, where the new header is expected.
            grdHeader.CurrentRowIndex = tabHeader.Rows.Count - 1

        ElseIf TabSelect.SelectedIndex = GetTabIndex("Field") Then
            ' The field tab adds a blank row and puts the grid's current row back on the first
            ' row.
            Row = tabField.NewRow
            tabField.Rows.Add(Row)
            grdField.CurrentRowIndex = 0
        End If
    End Sub
#End Region
End Class
