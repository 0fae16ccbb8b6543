' Collects the report-definition edits made on this form into the shared pd object. PDApply turns
' each header-table row into a bracketed flag string plus content for the page header or footer.
' It splices newly added checked source fields into the select SQL and walks the field table to
' build the print-field list and the per-field style string, rewriting calculated fields in place.
' It then packs the row-to-column table into one text value and converts the grid selector values
' from names to codes. Finally it copies these, the check boxes and the text boxes into pd and
' shows the converted header and footer back in their text boxes.
Imports KHDataLibrary

Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads tabHeader, tabField, tabRowToCol, strSelectSql and the form controls, and writes the
    ''' results into pd; rows of tabField for calculated fields are changed in place, not copied.
    ''' </summary>
    Public Sub PDApply()
        Dim qRowView As DataRowView
        Dim strRowToColTxt As String = ""
        Dim i, j, qCount, FI, SI As Integer
        Dim strFieldCode As String, strFieldNameAs As String, strFieldSource As String
        Dim strPrintFields As String = "" '打印字段串
        Dim strSelectStyle As String = "" '表体中各域的格式说明串
        Dim strPageFooter, strPageHeader As String
        Dim strRowToColCode, strRowToColValue As String
        Dim strItem As String
        '用标题表各行的列内容拼成脚注和页注的字符串加于用印内容的首尾,一行一次
        For i = 0 To tabHeader.DefaultView.Count - 1
            ' Each row starts a fresh flag string; flags are appended in a fixed order (\h, \s, \v
            ' or \w, \n, \a, \f, alignment, \t font) before the brackets are added.
            strItem = ""
            qRowView = tabHeader.DefaultView(i)
            '依次检查分散的标志放在内容串的首部
            If qRowView("HeaderCheck").ToString = "False" Then strItem &= "\h" '不打印
            ' Val yields 0 for empty or non-numeric text, so no \s flag is written then.
            If Val(qRowView("HeaderLeftSpace").ToString) > 0 Then strItem = strItem & "\s" & qRowView("HeaderLeftSpace").ToString '只在开始有数时才加上,否则默认为0
            ' Val of blank text is 0, so this branch also runs when the length is empty; only a
            ' negative number skips both \v and \w.
            If Val(qRowView("HeaderLength").ToString) >= 0 Then
                If qRowView("HeaderMultiCol").ToString = "True" Then '能跨列
                    strItem = strItem & "\v" & qRowView("HeaderLength").ToString '取上一列的列宽
                Else '不能跨列总有长度"0"
                    strItem = strItem & "\w" & qRowView("HeaderLength").ToString
                End If
            Else '长度为空,即取上一列的列宽
            End If
            If qRowView("HeaderNextRow").ToString = "True" Then strItem &= "\n" '下一行
            If qRowView("HeaderMultiRow").ToString = "True" Then strItem &= "\a" '能跨行
            If qRowView("HeaderFrame").ToString = "True" Then strItem &= "\f" '有边框
            '检查对齐方式,分别处理右对齐,居中对齐和左对齐
            j = Len(qRowView("HeaderAlign").ToString)
            ' Alignment text is matched by prefix, and any text after the prefix is appended right
            ' after the flag, e.g. 右对齐2 gives \r2; text matching none of the three prefixes adds
            ' no alignment flag.
            If Len(qRowView("HeaderAlign").ToString) >= 3 AndAlso _
                qRowView("HeaderAlign").ToString.Substring(0, 3) = "右对齐" Then
                strItem &= "\r"
                If Len(qRowView("HeaderAlign").ToString) > 3 Then strItem &= qRowView("HeaderAlign").ToString.Substring(3) '有附加的说明串
            Else
                If Len(qRowView("HeaderAlign").ToString) >= 2 AndAlso _
                    qRowView("HeaderAlign").ToString.Substring(0, 2) = "居中" Then
                    strItem &= "\c"
                    If Len(qRowView("HeaderAlign").ToString) > 2 Then strItem &= qRowView("HeaderAlign").ToString.Substring(2) '有附加的说明串
                Else
                    If Len(qRowView("HeaderAlign").ToString) >= 3 AndAlso _
                        qRowView("HeaderAlign").ToString.Substring(0, 3) = "左对齐" Then
                        strItem &= "\l"
                        If Len(qRowView("HeaderAlign").ToString) > 3 Then strItem &= qRowView("HeaderAlign").ToString.Substring(3) '有附加的说明串
                    End If
                End If
            End If
            '字体放到说明串的最后,可以不加字体"\t"
            If Len(qRowView("HeaderFont").ToString) > 0 Then strItem = strItem & "\t" & qRowView("HeaderFont").ToString
            ' Example: a hidden row with left space 2, length 10, not multi-column and centred
            ' gives [\h\s2\w10\c]; a row that produced no flags still gets [\w].
            If Len(strItem) > 0 Then
                strItem = "[" & strItem & "]"
            Else
                strItem = "[\w]"
            End If
            'strItem已完成处理最后跟上内容部分,先处理内容
            If qRowView("HeaderExpressions").ToString.IndexOf("[=") >= 0 OrElse qRowView("HeaderExpressions").ToString.IndexOf("[?") >= 0 Then '只要是公式宏就不再加类型,和优先加常规名
                j = 0
            Else
                j = 1
            End If
            ' j is 0 or 1 and And works bitwise against the Boolean (True is -1), so the
            ' expression text is used only when j is 1 and it holds no [+; every other case uses
            ' HeaderContent.
            If j And qRowView("HeaderExpressions").ToString.IndexOf("[+") < 0 Then
                strItem &= qRowView("HeaderExpressions").ToString
            Else
                strItem &= qRowView("HeaderContent").ToString
            End If
            ' Rows not marked 页头 all go to the footer; each item is wrapped in braces and appended
            ' in view order, e.g. {[\w5]text}.
            If qRowView("HeaderPlace").ToString = "页头" Then
                strPageHeader = strPageHeader & "{" & strItem & "}"
            Else
                strPageFooter = strPageFooter & "{" & strItem & "}"
            End If
            qRowView = Nothing
        Next
        ' VB string comparison treats Nothing as empty, so this block is skipped for both a null
        ' and an empty query.
        If strSelectSql <> Nothing Then
            SI = strSelectSql.ToLower.IndexOf("select ")
            If SI >= 0 Then
                FI = tabField.DefaultView.Count - 1
                For i = 0 To FI
                    If tabField.DefaultView(i)("FieldState").ToString = "新项" AndAlso tabField.DefaultView(i)("FieldCheck").ToString.ToLower = "true" Then
                        ' Each source is inserted directly after "select ", so later fields land
                        ' in front of earlier ones: select a from t with new fields x then y
                        ' becomes select y,x,a from t. ToLower only locates the keyword; the
                        ' original casing is kept.
                        strSelectSql = strSelectSql.Substring(0, SI + 7) & tabField.DefaultView(i)("FieldSource") & "," & strSelectSql.Substring(SI + 7)
                    End If
                Next
            End If
            If strSelectSql = pd.GridSelectSql Then strSelectSql = "" '与原sql相同无需另外保存
        End If
        qCount = tabField.DefaultView.Count - 1
        i = 0
        For i = 0 To qCount
            ' Calculated fields and fields with no state are treated as new: a NewFieldCode entry
            ' is recorded and their code, name and type are overwritten in tabField itself before
            ' the shared steps below read FieldCode.
            If tabField.DefaultView(i)("FieldState").ToString = "计算" Or tabField.DefaultView(i)("FieldState").ToString = "" Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & "NewFieldCode=" & tabField.DefaultView(i)("FieldNameAs")
                tabField.DefaultView(i)("FieldCode") = tabField.DefaultView(i)("FieldNameAs")
                tabField.DefaultView(i)("FieldName") = tabField.DefaultView(i)("FieldNameAs")
                tabField.DefaultView(i)("FieldType") = "Decimal" '新字段一定是数字型
            End If
            strFieldCode = tabField.DefaultView(i)("FieldCode").ToString
            strFieldNameAs = tabField.DefaultView(i)("FieldNameAs").ToString
            strFieldSource = tabField.DefaultView(i)("FieldSource").ToString
            ' A field is printed when checked, and the next check also adds each unchecked field
            ' that has a source, so only unchecked fields without a source are left out.
            If tabField.DefaultView(i)("FieldCheck") Then
                strPrintFields = strPrintFields & IIf(Len(strPrintFields) = 0, "", ",") & strFieldCode
            End If
            '根据各字段的列表项填入用于选择和定义的frmGridSelect
            strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Index=" & CStr(i)
            If strFieldSource <> "" And tabField.DefaultView(i)("FieldCheck").ToString.ToLower <> "true" Then
                strPrintFields = strPrintFields & IIf(Len(strPrintFields) = 0, "", ",") & strFieldCode '数据库字段一定要打印
            End If
            strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & "=" & strFieldNameAs
            If Len(tabField.DefaultView(i)("FieldGroup").ToString) > 0 Then strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Group=" & tabField.DefaultView(i)("FieldGroup").ToString
            ' MaxLength is written only when positive and Dec only when zero or more, so a
            ' negative Dec leaves that setting out.
            If tabField.DefaultView(i)("FieldMaxLength") > 0 Then strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".MaxLength=" & tabField.DefaultView(i)("FieldMaxLength").ToString
            If tabField.DefaultView(i)("FieldDec") >= 0 Then strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Dec=" & tabField.DefaultView(i)("FieldDec").ToString
            ' Type membership is tested by wrapping both the list and the type in commas, so only
            ' a whole-item match counts, not part of another type name.
            If (("," & cstrDataTypeNameNumber & ",").IndexOf("," & tabField.DefaultView(i)("FieldType") & ",") >= 0) And _
                (tabField.DefaultView(i)("FieldIsFormat")) Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".IsFormat=" & tabField.DefaultView(i)("FieldIsFormat").ToString
            End If
            If (tabField.DefaultView(i)("FieldType") = cstrDataTypeNameDataTime) And _
                (tabField.DefaultView(i)("FieldIsTime")) Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".IsTime=" & tabField.DefaultView(i)("FieldIsTime").ToString
            End If
            If tabField.DefaultView(i)("FieldIsNoRowLine") Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".IsNoRowLine=" & tabField.DefaultView(i)("FieldIsNoRowLine").ToString
            End If
            If tabField.DefaultView(i)("FieldIsNoNull") Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".IsNoNull=" & tabField.DefaultView(i)("FieldIsNoNull").ToString
            End If

            ' Without an explicit alignment, numeric types default to 右对齐 and all others to 左对齐.
            If Len(tabField.DefaultView(i)("FieldAlign")) > 0 Then
                strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Align=" & tabField.DefaultView(i)("FieldAlign").ToString
            Else
                If ("," & cstrDataTypeNameNumber & ",").IndexOf("," & tabField.DefaultView(i)("FieldType") & ",") >= 0 Then
                    strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Align=右对齐"
                Else
                    strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Align=左对齐"
                End If
            End If
            '增加请示表达式信息
            strSelectStyle = strSelectStyle & IIf(Len(strSelectStyle) = 0, "", ",") & strFieldCode & ".Expressions=" & tabField.DefaultView(i)("FieldExpressions").ToString
        Next
        ' A completed For loop leaves i at qCount + 1, so this branch runs once the field loop has
        ' run to its end.
        If i > qCount Then '真正完成了
            qCount = tabRowToCol.DefaultView.Count - 1
            For i = 0 To qCount
                strRowToColCode = tabRowToCol.DefaultView(i)("RowToColCode")
                strRowToColValue = tabRowToCol.DefaultView(i)("RowToColValue")
                ' Consecutive rows sharing a code are merged, so the view's order decides
                ' grouping: rows (A,1),(A,2),(B,3) give A:1,2;B:3, and a code that reappears later
                ' starts a new group.
                If i = 0 OrElse strRowToColCode <> tabRowToCol.DefaultView(i - 1)("RowToColCode") Then
                    strRowToColTxt = strRowToColTxt & IIf(Len(strRowToColTxt) = 0, "", ";") & strRowToColCode & ":" & strRowToColValue
                Else
                    strRowToColTxt = strRowToColTxt & IIf(Len(strRowToColTxt) = 0, "", ",") & strRowToColValue
                End If
            Next
            pd.RowToColValues = strRowToColTxt
            ' Selector values are converted from names to codes and written back to the controls
            ' before being copied into pd below.
            Me.chcGridTotalFields.Value = FieldNameToCode(Me.chcGridTotalFields.Value)
            Me.chcGridChineseField.Value = FieldNameToCode(Me.chcGridChineseField.Value)
            Me.chcGridSortFields.Value = FieldNameToCode(Me.chcGridSortFields.Value)
            Me.chcGridPaginationFields.Value = FieldNameToCode(Me.chcGridPaginationFields.Value)
            Me.chcGridStatisticsFields.Value = FieldNameToCode(Me.chcGridStatisticsFields.Value)
            Me.chcGridSumFields.Value = FieldNameToCode(Me.chcGridSumFields.Value)
            Me.chcGridRowToColFields.Value = FieldNameToCode(Me.chcGridRowToColFields.Value)
            Me.pd.GridPrintFields = strPrintFields
            Me.pd.GridSelectStyle = strSelectStyle
            Me.pd.GridIsDeleteColNull = chkGridIsDeleteColNull.Checked
            Me.pd.GridIsDeleteRowNull = chkGridIsDeleteRowNull.Checked
            Me.pd.GridIsFillblank = chkGridIsFillBlank.Checked
            Me.pd.PaperIsZoomIn = chkPaperIsZoomIn.Checked
            Me.pd.GridIsPageTotal = chkGridIsPageTotal.Checked
            Me.pd.GridIsSumTotal = chkGridIsSumTotal.Checked
            Me.pd.GridIsRowAutoNumber = chkGridIsRowAutoNumber.Checked
            Me.pd.GridMaxColCharNumber = CInt(nupGridMaxColCharNumber.Text)
            Me.pd.GridAdjunctFields = txtGridAdjuctFields.Text
            Me.pd.GridTotalFields = chcGridTotalFields.Value
            Me.pd.GridChineseField = chcGridChineseField.Value
            Me.pd.GridSortFields = chcGridSortFields.Value
            Me.pd.GridStatisticsFields = chcGridStatisticsFields.Value
            Me.pd.GridSumFields = chcGridSumFields.Value
            Me.pd.GridPaginationFields = chcGridPaginationFields.Value
            Me.pd.GridRowToColFields = chcGridRowToColFields.Value
            ' The header and footer strings go through the name-to-code conversion, and the
            ' converted text is what the text boxes then show.
            pd.PageHeader = pd.HeaderFooterNameToCode(strPageHeader)
            pd.PageFooter = pd.HeaderFooterNameToCode(strPageFooter)
            Me.txtHeader.Text = pd.PageHeader
            Me.txtFooter.Text = pd.PageFooter
            pd.ReportCode = Me.txtCode.Text
            pd.ReportName = txtName.Text
            pd.PageTitle = txtTitle.Text
            pd.PageSubTitle = txtSubTitle.Text
            pd.IsPdNeedSave = Me.chbisPDNeedSave.Checked
        Else '失败
            Exit Sub
        End If
    End Sub

End Class
