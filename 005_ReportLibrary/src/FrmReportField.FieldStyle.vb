' Fills the report form's field-settings grid. The first time it runs, it creates the columns of
' tabField and a matching DataGridTableStyle for grdField. It then appends one row for each column
' of pd.PageTable and one for each "NewFieldCode=" entry in pd.GridSelectStyle. Each row's
' settings are read from pd.GridSelectStyle through pd.GetSelectStyle using keys such as
' code.Group or code.Align, with a default for any missing key. pd.GridPrintFields decides which
' rows are ticked for printing, and pd.GridCanPrintFields, when not empty, limits which rows are
' added. Rows are appended to tabField without clearing it, and the method also sets strSelectSql.
Imports KHDataLibrary
Imports LordeVia.DataGridEx
Imports KHPublicLibrary

Partial Public Class FrmReportField
    Inherits System.Windows.Forms.Form

#Region "定数の定義"

#End Region

#Region "変数の定義"

#End Region

#Region "イベントの定義"

#End Region

#Region "メソッドの定義"
    Public Sub FieldBuildStyle()
        Dim tsFieldDefine As DataGridTableStyle = Nothing
        Dim dgcChkBox As DataGridBoolColumn = Nothing
        Dim dgcCbo As DataGridComboBoxColumn = Nothing
        Dim gctFieldName As DataGridTextBoxColumn = Nothing
        Dim tsRow As DataRow = Nothing

        Dim intIndex As Integer = 0
        Dim intIndex1 As Integer = 0
        Dim intIndex3 As Integer = 0
        Dim strFieldCode As String = Nothing
        Dim strFieldName As String = Nothing
        Dim strPrintFields As String = Nothing
        Dim strString1 As String = Nothing

        Dim strAlign() As String = Nothing
        Dim chrSeparator() As Char = Nothing
        Dim intSubscript As Integer = 0

        tsFieldDefine = New DataGridTableStyle
        ' The column set and table style are built only while tabField has no columns, so later
        ' calls reuse the layout and only append rows. Only columns given a style here are shown,
        ' so FieldName, FieldType and FieldSource are kept in the table but not displayed.
        If tabField.Columns.Count = 0 Then
            ' The spec is a comma list of Name=TypeName pairs passed to KHTableAddColumn.
            ' FieldOrder is declared as String, so sorting by it compares text, not numbers.
            strString1 = "FieldCode=System.String,FieldName=System.String,FieldState=System.String,FieldCheck=System.Boolean"
            strString1 = strString1 & _
                        ",FieldNameAs=System.String,FieldGroup=System.String,FieldMaxLength=System.Int32," & _
                        "FieldDec=System.int32"
            strString1 = strString1 & _
                        ",FieldIsFormat=System.Boolean,FieldIsTime=System.Boolean,FieldIsNoRowLine=System" & _
                        ".Boolean,FieldIsNoNull=System.Boolean,FieldAlign=System.String"
            strString1 = strString1 & _
                        ",FieldExpressions=System.String,FieldType=System.String,FieldOrder=System.String"
            strString1 = strString1 & _
                        ",FieldSource=System.String"
            TableDataHelper.KHTableAddColumn(tabField, strString1)
            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldState"
            gctFieldName.HeaderText = "状态"
            gctFieldName.Width = 40
            gctFieldName.ReadOnly = True
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldState").DefaultValue = ""


            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "FieldCheck"
            dgcChkBox.HeaderText = "打印"
            dgcChkBox.Width = 40
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            tsFieldDefine.GridColumnStyles.Add(dgcChkBox)
            tabField.Columns("FieldCheck").DefaultValue = "True"

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldNameAs"
            gctFieldName.HeaderText = "别名"
            gctFieldName.Width = 100
            gctFieldName.ReadOnly = False
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldNameAs").DefaultValue = ""

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldGroup"
            gctFieldName.HeaderText = "列分栏名"
            gctFieldName.Width = 80
            gctFieldName.ReadOnly = False
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldGroup").DefaultValue = ""

            strAlign = New String() {"左对齐", "居中", "右对齐"}
            ' The three texts are the same values the row code below writes into FieldAlign, so
            ' every alignment it produces is one of the drop-down's choices.
            dgcCbo = New DataGridComboBoxColumn(strAlign, ComboBoxStyle.DropDownList, True)
            dgcCbo.MappingName = "FieldAlign"
            dgcCbo.HeaderText = "对  齐"
            dgcCbo.Width = 60
            dgcCbo.ReadOnly = False
            dgcCbo.NullText = ""
            tsFieldDefine.GridColumnStyles.Add(dgcCbo)
            tabField.Columns("FieldAlign").DefaultValue = "左对齐"

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldMaxLength"
            gctFieldName.HeaderText = "定长"
            gctFieldName.Width = 34
            gctFieldName.ReadOnly = False
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldMaxLength").DefaultValue = "0"

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldDec"
            gctFieldName.HeaderText = "小数"
            gctFieldName.Width = 34
            gctFieldName.ReadOnly = False
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            ' The -1 default matches the default passed to GetSelectStyle for the .Dec key further
            ' down.
            tabField.Columns("FieldDec").DefaultValue = "-1"

            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "FieldIsFormat"
            dgcChkBox.HeaderText = "分段"
            dgcChkBox.Width = 34
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            tsFieldDefine.GridColumnStyles.Add(dgcChkBox)
            tabField.Columns("FieldIsFormat").DefaultValue = "False"


            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "FieldIsTime"
            dgcChkBox.HeaderText = "时间"
            dgcChkBox.Width = 34
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            tsFieldDefine.GridColumnStyles.Add(dgcChkBox)
            tabField.Columns("FieldIsTime").DefaultValue = "False"


            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "FieldIsNoRowLine"
            dgcChkBox.HeaderText = "通列"
            dgcChkBox.Width = 34
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            tsFieldDefine.GridColumnStyles.Add(dgcChkBox)
            tabField.Columns("FieldIsNoRowLine").DefaultValue = "False"

            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "FieldIsNoNull"
            dgcChkBox.HeaderText = "非空"
            dgcChkBox.Width = 34
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            tsFieldDefine.GridColumnStyles.Add(dgcChkBox)
            tabField.Columns("FieldIsNoNull").DefaultValue = "False"

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldExpressions"
            gctFieldName.HeaderText = "计算公式"
            gctFieldName.Width = 120
            gctFieldName.ReadOnly = False
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldExpressions").DefaultValue = ""


            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldCode"
            gctFieldName.HeaderText = "项目代号"
            gctFieldName.Width = 80
            gctFieldName.ReadOnly = True
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldSource").DefaultValue = ""

            gctFieldName = New DataGridTextBoxColumn
            gctFieldName.MappingName = "FieldOrder"
            gctFieldName.HeaderText = "项目顺序"
            gctFieldName.Width = 80
            gctFieldName.ReadOnly = True
            gctFieldName.TextBox.AutoSize = True
            gctFieldName.TextBox.BackColor = Color.LightBlue
            tsFieldDefine.GridColumnStyles.Add(gctFieldName)
            tabField.Columns("FieldOrder").DefaultValue = "0"

            tsFieldDefine.MappingName = tabField.TableName
            tsFieldDefine.SelectionBackColor = System.Drawing.Color.LightBlue
            tsFieldDefine.AllowSorting = False
            ' Sorting the default view by FieldOrder puts rows ticked for printing ahead of
            ' unticked ones (prefix 1 versus 2, see below).
            tabField.DefaultView.Sort = "FieldOrder"
            ' The styles are cleared before adding, so grdField holds only this style, which
            ' MappingName ties to tabField.
            grdField.TableStyles.Clear()
            grdField.TableStyles.Add(tsFieldDefine)
        End If

        ' A report made from a table has no select statement (Nothing); 删旧项 edits it as text.
        strSelectSql = If(pd.GridSelectSql, "")
        ' When not empty, GridCanPrintFields is a comma list that limits which rows both loops
        ' add.
        strPrintFields = pd.GridCanPrintFields
        For intIndex = 0 To pd.PageTable.Columns.Count - 1
            strFieldCode = pd.PageTable.Columns(intIndex).ColumnName
            ' The column name serves as both the lookup key and the default, so a column with no
            ' stored style keeps its own name.
            strFieldName = pd.GetSelectStyle(strFieldCode, pd.GridSelectStyle, strFieldCode)

            ' Only names whose first character falls between "A" and "z" by string comparison are
            ' trimmed and made unique. Other names are used as they stand and may repeat.
            If strFieldName.Substring(0, 1) >= "A" And strFieldName.Substring(0, 1) <= "z" Then
                intSubscript = strFieldName.Length - 1
                intIndex1 = 0
                Do While intIndex1 <= intSubscript
                    ' This drops everything up to and including the first digit that is not the
                    ' last character. For example, "A1Name" becomes "Name", while "Name1" is
                    ' unchanged because its only digit is last.
                    If strFieldName.Substring(intIndex1, 1) >= "0" And strFieldName.Substring(intIndex1, 1) <= "9" And intIndex1 < strFieldName.Length - 1 Then
                        strFieldName = strFieldName.Substring(intIndex1 + 1)
                        Exit Do
                    Else
                        intIndex1 = intIndex1 + 1
                    End If
                Loop
                ' A name that a row already has gets the next number: 名称, 名称2, 名称3.
                strString1 = strFieldName
                intIndex3 = 2
                ' Doubling the quotes keeps a name containing an apostrophe from breaking the
                ' Select filter. The check covers every row already in tabField, including rows
                ' from earlier calls.
                Do While tabField.Select("FieldName='" & strFieldName.Replace("'", "''") & "'").Length > 0
                    strFieldName = strString1 & CStr(intIndex3)
                    intIndex3 = intIndex3 + 1
                Loop
            Else
            End If

            tsRow = tabField.NewRow

            If Len(pd.GridPrintFields) > 0 Then
                ' Wrapping both the list and the code in commas matches whole entries only, so
                ' code "A" is not found in "AB,C". When the print list is empty, no real column is
                ' ticked.
                tsRow.Item("FieldCheck") = ("," & pd.GridPrintFields & ",").IndexOf("," & strFieldCode & ",") >= 0
            Else
                tsRow.Item("FieldCheck") = False
            End If
            tsRow.Item("FieldState") = "已有"
            tsRow.Item("FieldCode") = strFieldCode
            tsRow.Item("FieldName") = strFieldName
            tsRow.Item("FieldNameAs") = strFieldName
            ' The type name, for example "Decimal" or "String", is what the numeric and date
            ' checks below compare against.
            tsRow.Item("FieldType") = pd.PageTable.Columns(intIndex).DataType.Name

            strString1 = pd.GetSelectStyle(strFieldCode & ".Group", pd.GridSelectStyle, "")
            tsRow.Item("FieldGroup") = strString1
            strString1 = pd.GetSelectStyle(strFieldCode & ".MaxLength", pd.GridSelectStyle, "0")
            ' Val turns a missing or non-numeric setting into 0.
            tsRow.Item("FieldMaxLength") = Val(strString1)
            strString1 = pd.GetSelectStyle(strFieldCode & ".Dec", pd.GridSelectStyle, "-1")
            tsRow.Item("FieldDec") = Val(strString1)
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsFormat", pd.GridSelectStyle, "False")
            ' The formatting flag holds only when the type name is a whole entry of
            ' cstrDataTypeNameNumber and the stored setting reads "true" in any letter case.
            tsRow.Item("FieldIsFormat") = ("," & cstrDataTypeNameNumber & ",").IndexOf("," & tsRow.Item("FieldType") & ",") >= 0 And strString1.ToLower = "true"
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsTime", pd.GridSelectStyle, "False")
            ' The time flag likewise needs both a column type equal to cstrDataTypeNameDataTime
            ' and a stored "true".
            tsRow.Item("FieldIsTime") = pd.PageTable.Columns(intIndex).DataType.Name = cstrDataTypeNameDataTime And strString1.ToLower = "true"
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsNoRowLine", pd.GridSelectStyle, "False")
            ' IsNoRowLine and IsNoNull are stored as the text that was read, and the DataRow
            ' converts that text for the Boolean columns.
            tsRow.Item("FieldIsNoRowLine") = strString1
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsNoNull", pd.GridSelectStyle, "False")
            tsRow.Item("FieldIsNoNull") = strString1

            strString1 = pd.GetSelectStyle(strFieldCode & ".Align", pd.GridSelectStyle, "")
            ' With no stored alignment, numeric types default to right-aligned and all others to
            ' left-aligned.
            If Len(strString1) = 0 Then
                If ("," & cstrDataTypeNameNumber & ",").IndexOf("," & pd.PageTable.Columns(intIndex).DataType.Name & ",") >= 0 Then
                    strString1 = "右对齐"
                Else
                    strString1 = "左对齐"
                End If
            End If
            tsRow.Item("FieldAlign") = strString1

            strString1 = pd.GetSelectStyle(strFieldCode & ".Expressions", pd.GridSelectStyle, "")
            tsRow.Item("FieldExpressions") = strString1

            ' The order is 10000 for ticked rows or 20000 for others, plus the stored .Index or
            ' else the column position. For an unticked column at position 3 with no .Index, this
            ' gives 20000+3, written "20003". Str adds a leading space to positive numbers, and
            ' LTrim removes it.
            tsRow.Item("FieldOrder") = LTrim(Str(IIf(tsRow.Item("FieldCheck").ToString.ToLower = "true", 10000, 20000) + Val(pd.GetSelectStyle(strFieldCode & ".Index", pd.GridSelectStyle, LTrim(Str(intIndex))))))

            tsRow.Item("FieldSource") = ""
            ' The row is built in full even when filtered out. It is added only when there is no
            ' limiting list or the list contains its code.
            If Len(strPrintFields) = 0 OrElse ("," & strPrintFields & ",").IndexOf("," & tsRow.Item("FieldCode") & ",") >= 0 Then
                tabField.Rows.Add(tsRow)
            End If
        Next

        '主体打印，处理计算字段
        intIndex = 0
        ' Each "NewFieldCode=" occurrence in the style text defines a computed field. The search
        ' resumes from intIndex.
        Do While pd.GridSelectStyle.IndexOf("NewFieldCode=", intIndex) >= 0
            ' With position 1, KhSubstr puts the first comma-separated piece of the text starting
            ' at the match into strString1. For example, "NewFieldCode=Total,..." gives
            ' "NewFieldCode=Total", and removing the prefix leaves the code "Total".
            PublicString.KhSubstr(pd.GridSelectStyle.Substring(pd.GridSelectStyle.IndexOf("NewFieldCode=", intIndex)), CType(",", System.Char()), strString1, 1)
            strFieldCode = strString1.Substring(Len("NewFieldCode="))
            ' Unlike real columns, computed names are neither trimmed nor made unique.
            strFieldName = strFieldCode

            tsRow = tabField.NewRow

            If Len(pd.GridPrintFields) > 0 Then
                tsRow.Item("FieldCheck") = ("," & pd.GridPrintFields & ",").IndexOf("," & strFieldCode & ",") >= 0
            Else
                ' With an empty print list, computed fields are ticked by default, while real
                ' columns are not.
                tsRow.Item("FieldCheck") = True
            End If
            tsRow.Item("FieldState") = "计算"
            tsRow.Item("FieldCode") = strFieldCode
            tsRow.Item("FieldName") = strFieldName
            tsRow.Item("FieldNameAs") = strFieldName
            ' Computed fields always get the type Decimal, so the formatting check below tests
            ' that text.
            tsRow.Item("FieldType") = "Decimal"

            strString1 = pd.GetSelectStyle(strFieldCode & ".Group", pd.GridSelectStyle, "")
            tsRow.Item("FieldGroup") = strString1
            strString1 = pd.GetSelectStyle(strFieldCode & ".MaxLength", pd.GridSelectStyle, "0")
            tsRow.Item("FieldMaxLength") = Val(strString1)
            strString1 = pd.GetSelectStyle(strFieldCode & ".Dec", pd.GridSelectStyle, "-1")
            tsRow.Item("FieldDec") = Val(strString1)
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsFormat", pd.GridSelectStyle, "False")
            ' Here the type is searched as plain text inside the comma-wrapped list, not as a
            ' whole comma-wrapped entry.
            tsRow.Item("FieldIsFormat") = ("," & cstrDataTypeNameNumber & ",").IndexOf(tsRow.Item("FieldType")) >= 0 And strString1.ToLower = "true"
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsTime", pd.GridSelectStyle, "False")
            ' The time, no-row-line and no-null flags come from the settings alone and are
            ' converted to Boolean here.
            tsRow.Item("FieldIsTime") = strString1.ToLower = "true"
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsNoRowLine", pd.GridSelectStyle, "False")
            tsRow.Item("FieldIsNoRowLine") = strString1.ToLower = "true"
            strString1 = pd.GetSelectStyle(strFieldCode & ".IsNoNull", pd.GridSelectStyle, "False")
            tsRow.Item("FieldIsNoNull") = strString1.ToLower = "true"

            strString1 = pd.GetSelectStyle(strFieldCode & ".Align", pd.GridSelectStyle, "")
            If Len(strString1) = 0 Then
                ' Computed fields with no stored alignment default to right-aligned.
                strString1 = "右对齐"
            End If
            tsRow.Item("FieldAlign") = strString1

            strString1 = pd.GetSelectStyle(strFieldCode & ".Expressions", pd.GridSelectStyle, "")
            tsRow.Item("FieldExpressions") = strString1

            ' The fallback index is intIndex, the character position where this search began, not
            ' a count of computed fields. The first field starts from 0, so when ticked and
            ' without an .Index it gets "10000".
            tsRow.Item("FieldOrder") = LTrim(Str(IIf(tsRow.Item("FieldCheck").ToString.ToLower = "true", 10000, 20000) + Val(pd.GetSelectStyle(strFieldCode & ".Index", pd.GridSelectStyle, LTrim(Str(intIndex))))))

            tsRow.Item("FieldSource") = ""
            If Len(strPrintFields) = 0 OrElse ("," & strPrintFields & ",").IndexOf("," & tsRow.Item("FieldCode") & ",") >= 0 Then
                tabField.Rows.Add(tsRow)
            End If

            ' Moving past this match's prefix lets IndexOf find the next entry. The loop ends when
            ' no entry remains.
            intIndex = pd.GridSelectStyle.IndexOf("NewFieldCode=", intIndex) + Len("NewFieldCode=")
        Loop

        ' This walks the GridPrintFields entries 1, 2 and so on. The method returns at the first
        ' position where KhSubstr finds no entry or the entry is not a column of pd.PageTable, and
        ' the loop stores nothing along the way.
        intIndex = 0
        Do While True
            intIndex = intIndex + 1
            chrSeparator = New Char() {","c}
            If PublicString.KhSubstr(pd.GridPrintFields, chrSeparator, strString1, intIndex) = False Then
                Exit Sub
            End If
            If pd.PageTable.Columns.IndexOf(strString1) < 0 Then
                Exit Sub
            End If
        Loop
    End Sub
#End Region

End Class
