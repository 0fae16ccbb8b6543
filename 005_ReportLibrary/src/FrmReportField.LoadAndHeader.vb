' Loads the report field settings form and turns the report definition held in pd into three
' editable grids: header and footer items, fields, and row-to-column settings. Load runs once. It
' stops early when pd has no page table. It gives tabObject the columns that the header lookups
' read, then builds each grid's style, copies pd's flags and texts into the controls, binds the
' tables and picks the first tab. HeaderBuildStyle creates tabHeader's schema and grid style on
' its first call. It then splits pd's header and footer strings into groups, decodes each group's
' backslash switches into one row, and matches the group's content to a built-in item, an object
' or a page parameter. The font button handler edits HeaderFont in those rows. GetTabIndex finds
' tabs by part of their name and is shared by Load and the delete-button logic.
Imports KHDataLibrary.TableDataHelper
Imports KHPublicLibrary
Imports LordeVia.DataGridEx

Partial Public Class FrmReportField
    Inherits Form

#Region "窗体变量"

#End Region

#Region "窗体事件"

    Private Sub FrmReportField_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' blnRunOne is set before any other work, so a second Load event does nothing, even after
        ' the early close below.
        If blnRunOne Then
            Exit Sub
        End If
        blnRunOne = True
        ' Showing the form and pumping messages lets it paint before the slow style building
        ' starts under the wait cursor.
        Me.Visible = True
        Application.DoEvents()

        ' With no page table there is nothing to set up, so the dialog returns Cancel. The cursor
        ' has not been changed yet, so it needs no restoring here.
        If pd.PageTable Is Nothing Then
            MessageBox.Show("报表没有数据，不能设置打印项目", "设置项目", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If
        ' The wait cursor is put back to the default only at the end of this method.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        '表格
        grdField_CurrentCellChanged(Nothing, Nothing)

        ' The object table gets the columns that the header lookups and OK read, so their
        ' filters find them.
        KHTableAddColumn(tabObject, "Functionid=System.String,ObjectType=System.String,ObjectCode=System.String,ObjectName=System.String,ObjectValue=System.String")
        '页头
        '绘制样式
        HeaderBuildStyle()
        '字段
        '绘制样式
        FieldBuildStyle()
        '行转列
        '绘制样式
        RowToColBuildStyle()

        '表格可用性
        chkGridIsDeleteColNull.Checked = pd.GridIsDeleteColNull
        chkGridIsDeleteRowNull.Checked = pd.GridIsDeleteRowNull
        chkGridIsFillBlank.Checked = pd.GridIsFillblank
        chkPaperIsZoomIn.Checked = pd.PaperIsZoomIn
        chkGridIsPageTotal.Checked = pd.GridIsPageTotal
        chkGridIsSumTotal.Checked = pd.GridIsSumTotal
        chkGridIsRowAutoNumber.Checked = pd.GridIsRowAutoNumber
        ' The numeric control is filled through its Text property, so the number is converted with
        ' CStr.
        nupGridMaxColCharNumber.Text = CStr(pd.GridMaxColCharNumber)
        txtGridAdjuctFields.Text = pd.GridAdjunctFields
        '表格需求
        chcGridTotalFields.Value = pd.GridTotalFields
        chcGridChineseField.Value = pd.GridChineseField
        chcGridSortFields.Value = pd.GridSortFields
        chcGridStatisticsFields.Value = pd.GridStatisticsFields
        chcGridSumFields.Value = pd.GridSumFields
        chcGridPaginationFields.Value = pd.GridPaginationFields
        chcGridRowToColFields.Value = pd.GridRowToColFields
        ' Only the sum, pagination and row-to-column choosers stay editable; the other four show
        ' pd's values without allowing changes.
        chcGridTotalFields.ReadOnly = True
        chcGridChineseField.ReadOnly = True
        chcGridSortFields.ReadOnly = True
        chcGridStatisticsFields.ReadOnly = True
        chcGridSumFields.ReadOnly = False
        chcGridPaginationFields.ReadOnly = False
        chcGridRowToColFields.ReadOnly = False

        ' Header and footer are shown here as raw strings; their parsed, editable form is the rows
        ' HeaderBuildStyle put in tabHeader.
        txtCode.Text = pd.ReportCode
        txtName.Text = pd.ReportName
        txtTitle.Text = pd.PageTitle
        txtSubTitle.Text = pd.PageSubTitle
        txtHeader.Text = pd.PageHeader
        txtFooter.Text = pd.PageFooter
        chbisPDNeedSave.Checked = pd.IsPdNeedSave

        '为了工整，所以页头、页脚置为不可用
        txtHeader.ReadOnly = True
        txtFooter.ReadOnly = True

        ''设置页头的表格
        tabHeader.DefaultView.AllowDelete = False
        tabHeader.DefaultView.AllowNew = False
        grdHeader.DataSource = tabHeader
        grdHeader.CaptionVisible = False

        ''设置字段的表格
        tabField.DefaultView.AllowDelete = False
        tabField.DefaultView.AllowNew = False
        grdField.DataSource = tabField
        grdField.CaptionVisible = False

        ''设置行转列的表格
        tabRowToCol.DefaultView.AllowDelete = False
        tabRowToCol.DefaultView.AllowNew = False
        grdRowToCol.DataSource = tabRowToCol
        grdRowToCol.CaptionVisible = False
        ' The Header tab opens first only when parsing pd's header and footer produced at least
        ' one row. Otherwise the Field tab opens first.
        If tabHeader.Rows.Count > 0 Then
          TabSelect.SelectedIndex = GetTabIndex("Header")
        Else
          TabSelect.SelectedIndex = GetTabIndex("Field")
        End If

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

#Region "TabControl公用函数"
    ''' <summary>
    ''' Returns the index of the first tab page whose Name contains the given text, compared
    ''' case-sensitively. For example, pages named pageField and pageHeader give 1 for "Header".
    ''' When no name matches, it returns the current SelectedIndex, so assigning the result back
    ''' leaves the selection as it was.
    ''' </summary>
    Private Function GetTabIndex(ByVal strTabSelectName As String)
        Dim i As Integer
        GetTabIndex = TabSelect.SelectedIndex
        For i = 0 To TabSelect.TabPages.Count - 1
            If TabSelect.TabPages.Item(i).Name.IndexOf(strTabSelectName) >= 0 Then
                GetTabIndex = i
                Exit For
            End If
        Next
    End Function
#End Region

#Region "表格事件"
    Private Sub grdField_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Delete is enabled only while one of the three grid tabs is selected. If a name matches
        ' no tab, GetTabIndex returns the selected index itself and that comparison is true. Load
        ' calls this directly with Nothing arguments.
        If TabSelect.SelectedIndex = GetTabIndex("Header") OrElse TabSelect.SelectedIndex = GetTabIndex("Field") OrElse TabSelect.SelectedIndex = GetTabIndex("RowToCol") Then
            CmdDel.Enabled = True
        Else
            CmdDel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' intRowIndex indexes tabHeader's sorted DefaultView, not its Rows collection, so every access
    ''' goes through DefaultView. The default font depends on the row's place: 页头 uses pd.FontHeader
    ''' and anything else uses pd.FontFooter.
    ''' </summary>
    Private Sub grdHeader_FontCellClick(ByVal sender As Object, ByVal e As EventArgs, ByVal intRowIndex As Integer, ByVal strFieldCode As String)
        Dim dltDialog As New FontDialog
        Dim strFontVal As String
        Dim strDefFont As String

        strFontVal = tabHeader.DefaultView.Item(intRowIndex).Item(strFieldCode).ToString
        strDefFont = PublicString.KhFontToString(IIf(tabHeader.DefaultView.Item(intRowIndex).Item("HeaderPlace").ToString = "页头", pd.FontHeader, pd.FontFooter))
        ' An empty cell means the row follows its place's default font, so the dialog opens on
        ' that default.
        If strFontVal = "" Then strFontVal = strDefFont

        dltDialog.Font = PublicString.KhStringToFont(strFontVal, "宋体,10.5")
        ' Cancelling the dialog leaves the cell untouched.
        If dltDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        strFontVal = PublicString.KhFontToString(dltDialog.Font)
        tabHeader.DefaultView.Item(intRowIndex).Row.BeginEdit()
        ' A font equal to the place default is stored as an empty string, so the row keeps
        ' following the default if that default later changes.
        If strFontVal <> strDefFont Then
            tabHeader.DefaultView.Item(intRowIndex).Item(strFieldCode) = strFontVal
        Else
            tabHeader.DefaultView.Item(intRowIndex).Item(strFieldCode) = ""
        End If
        tabHeader.DefaultView.Item(intRowIndex).Row.EndEdit()
    End Sub
#End Region

#Region "页头和页脚"

    '创建表头
    Private Sub HeaderBuildStyle()
        ' Builds the header and footer grid, then appends one tabHeader row per group in
        ' pd.PageHeader and pd.PageFooter. Load calls it once.
        Dim dtgTableStyle As New DataGridTableStyle
        Dim strColumns As String
        Dim dgcChkBox As DataGridBoolColumn
        Dim dgcCbo As DataGridComboBoxColumn
        Dim dgcTxt As DataGridTextBoxColumn
        Dim dgcBtnTxt As DataGridTextBoxButtonColumn
        Dim strCboList() As String
        Dim strCboColunm() As String
        Dim i, intPageParaLen, intObjLen, intHeaders, intParaLen, intObjectLen, intHeaderNames As Integer
        Dim strHeader As String, strHeaderName As String, strAllHeaderNames() As String
        Dim strHeaderValues As String
        Dim blnPrint, blnMultiRow, blnNewLine, blnFrame, blnMultiCol As Boolean
        Dim intCharacter As Integer
        Dim drDataRow As DataRow
        Dim sngLeftSpace, sngLength As Single
        Dim strAlign, strFontVal, strExpression, strContent, strDealHeader As String
        Dim strParaValue As String

        '--- 创建表的所有字段
        If tabHeader.Columns.Count = 0 Then
            ' The schema, column styles, combo lists and handlers are created only on the first
            ' call, when tabHeader has no columns. Rows, however, are appended on every call.
            strColumns = "HeaderPlace=System.String,HeaderCheck=System.Boolean"     '位置，是否打印
            strColumns += ",HeaderExpressions=System.String,HeaderContent=System.String"   '项目表达式，项目内容
            strColumns += ",HeaderMultiCol=System.Boolean,HeaderNextRow=System.Boolean"     '多列，新行
            strColumns += ",HeaderMultiRow=System.Boolean,HeaderFrame=System.Boolean"     '多行，边框
            strColumns += ",HeaderLeftSpace=System.Single,HeaderLength=System.Single"     '缩进，定长
            strColumns += ",HeaderAlign=System.String,HeaderFont=System.String"     '对齐，字体
            strColumns += ",HeaderOrder=System.String"
            KHTableAddColumn(tabHeader, strColumns)

            '--- 位置
            strCboColunm = New String() {"页头", "页脚"}

            ' DropDownList limits the place to the two listed values. New rows default to 页脚.
            dgcCbo = New DataGridComboBoxColumn(strCboColunm, ComboBoxStyle.DropDownList, -1)
            dgcCbo.MappingName = "HeaderPlace"
            dgcCbo.HeaderText = "位置"
            dgcCbo.Width = 50
            dgcCbo.ReadOnly = False
            dgcCbo.NullText = ""
            dtgTableStyle.GridColumnStyles.Add(dgcCbo)
            With tabHeader.Columns.Item("HeaderPlace")
                .DefaultValue = "页脚"
            End With

            '--- 是否打印
            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "HeaderCheck"
            dgcChkBox.HeaderText = "打印"
            dgcChkBox.Width = 30
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            dtgTableStyle.GridColumnStyles.Add(dgcChkBox)
            With tabHeader.Columns.Item("HeaderCheck")
                .DefaultValue = "True"
            End With

            ' An empty array, so Length starts at 0 and each append below grows the array by one
            ' at index Length.
            ReDim strCboList(-1)
            '--- 项目表达式
            '附加项目
            If pd.HeaderFooterFieldNameA Is Nothing = False Then
                ' The bound works out to Length - 1, the same size as HeaderFooterFieldNameA. For
                ' example, three names fill indices 0 to 2, and the separator then goes at index
                ' 3.
                ReDim Preserve strCboList(pd.HeaderFooterFieldNameA.Length - 1 + 1 - 1)
                For i = 0 To pd.HeaderFooterFieldNameA.Length - 1
                    strCboList(i) = pd.HeaderFooterFieldNameA(i)
                Next
                '增加分隔符，便于查看项目属于哪一类函数
                ReDim Preserve strCboList(strCboList.Length + 1 - 1)
                strCboList(strCboList.Length - 1) = "============"
            End If
            '页参数
            If pd.PageParameterTable Is Nothing = False Then
                intPageParaLen = pd.PageParameterTable.Rows.Count
                If intPageParaLen > 0 Then
                    For i = 0 To intPageParaLen - 1
                        ReDim Preserve strCboList(strCboList.Length + 1 - 1)
                        ' Page parameters are listed as "[?name]" and objects as "[=name]". The
                        ' parsing loop below writes the same forms into HeaderExpressions, so
                        ' parsed values match entries in this list.
                        strCboList(strCboList.Length - 1) = "[?" & pd.PageParameterTable.Rows(i).Item("ObjectName").ToString & "]"
                    Next
                    '增加分隔符，便于查看项目属于哪一类函数
                    ReDim Preserve strCboList(strCboList.Length + 1 - 1)
                    strCboList(strCboList.Length - 1) = "------------"
                End If
            End If
            '对象名
            If tabObject.Rows.Count > 0 Then
                intObjLen = tabObject.Rows.Count
                For i = 0 To intObjLen - 1
                    ReDim Preserve strCboList(strCboList.Length + 1 - 1)
                    strCboList(strCboList.Length - 1) = "[=" & tabObject.Rows.Item(i).Item("ObjectName").ToString & "]"
                Next
                '增加分隔符，便于查看项目属于哪一类函数
                ReDim Preserve strCboList(strCboList.Length + 1 - 1)
                strCboList(strCboList.Length - 1) = "============"
            End If
            '其它项
            ReDim Preserve strCboList(strCboList.Length + 1 - 1)
            ' "[+附加项]" is always the last entry and the default. The parser also falls back to it
            ' when content matches no built-in item, object or page parameter.
            strCboList(strCboList.Length - 1) = "[+附加项]"

            dgcCbo = New DataGridComboBoxColumn(strCboList, ComboBoxStyle.DropDownList, -1)
            dgcCbo.MappingName = "HeaderExpressions"
            dgcCbo.HeaderText = "项目表达式"
            dgcCbo.Width = 100
            dgcCbo.ReadOnly = False
            dgcCbo.NullText = ""
            dtgTableStyle.GridColumnStyles.Add(dgcCbo)
            With tabHeader.Columns.Item("HeaderExpressions")
                .DefaultValue = "[+附加项]"
            End With

            '--- 项目内容
            AddHandler dgcCbo.ComboBox.SelectedIndexChanged, AddressOf CboSelectedIndexChanged

            dgcTxt = New DataGridTextBoxColumn()
            dgcTxt.MappingName = "HeaderContent"
            dgcTxt.HeaderText = "项目内容"
            dgcTxt.Width = 200
            dgcTxt.ReadOnly = False
            dgcTxt.TextBox.AutoSize = True
            dgcTxt.TextBox.BackColor = Color.LightBlue
            dtgTableStyle.GridColumnStyles.Add(dgcTxt)
            With tabHeader.Columns.Item("HeaderContent")
                .DefaultValue = ""
            End With

            dgcTxt = New DataGridTextBoxColumn()
            dgcTxt.MappingName = "HeaderLength"
            dgcTxt.HeaderText = "定长"
            dgcTxt.Width = 30
            dgcTxt.ReadOnly = False
            dgcTxt.TextBox.AutoSize = True
            dgcTxt.TextBox.BackColor = Color.LightBlue
            dtgTableStyle.GridColumnStyles.Add(dgcTxt)
            With tabHeader.Columns.Item("HeaderLength")
                ' No column style is mapped to HeaderLeftSpace or HeaderOrder, so these values
                ' come only from parsing and are not shown in the grid.
                .DefaultValue = "30"
            End With

            '---是多列不？
            dgcChkBox = New DataGridBoolColumn()
            dgcChkBox.MappingName = "HeaderMultiCol"
            dgcChkBox.HeaderText = "多列"
            dgcChkBox.Width = 30
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            dtgTableStyle.GridColumnStyles.Add(dgcChkBox)
            With tabHeader.Columns.Item("HeaderMultiCol")
                .DefaultValue = "True"
            End With

            '---多行
            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "HeaderMultiRow"
            dgcChkBox.HeaderText = "多行"
            dgcChkBox.Width = 30
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            dtgTableStyle.GridColumnStyles.Add(dgcChkBox)
            With tabHeader.Columns.Item("HeaderMultiRow")
                .DefaultValue = "False"
            End With

            '---新行
            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "HeaderNextRow"
            dgcChkBox.HeaderText = "新行"
            dgcChkBox.Width = 30
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            dtgTableStyle.GridColumnStyles.Add(dgcChkBox)
            With tabHeader.Columns.Item("HeaderNextRow")
                .DefaultValue = "False"
            End With

            '---边框
            dgcChkBox = New DataGridBoolColumn
            dgcChkBox.MappingName = "HeaderFrame"
            dgcChkBox.HeaderText = "边框"
            dgcChkBox.Width = 30
            dgcChkBox.ReadOnly = False
            dgcChkBox.AllowNull = False
            dtgTableStyle.GridColumnStyles.Add(dgcChkBox)
            With tabHeader.Columns.Item("HeaderFrame")
                .DefaultValue = "False"
            End With

            '--- 字体
            dgcBtnTxt = New DataGridTextBoxButtonColumn
            ' The button passes the row index and the column's mapping name, which
            ' grdHeader_FontCellClick uses to read and write HeaderFont.
            AddHandler dgcBtnTxt.Button_Click, AddressOf grdHeader_FontCellClick
            dgcBtnTxt.MappingName = "HeaderFont"
            dgcBtnTxt.HeaderText = "字体"
            dgcBtnTxt.Width = 80
            dgcBtnTxt.ReadOnly = False
            dgcBtnTxt.TextBox.BackColor = Color.LightBlue
            dtgTableStyle.GridColumnStyles.Add(dgcBtnTxt)
            With tabHeader.Columns.Item("HeaderFont")
                .DefaultValue = ""
            End With

            '--- 对齐
            strCboColunm = New String() {"", "左对齐", "居中", "右对齐"}
            ' Alignment alone uses an editable DropDown, because the parser stores the alignment
            ' word followed by that switch's argument, and the result can be outside this list.
            dgcCbo = New DataGridComboBoxColumn(strCboColunm, ComboBoxStyle.DropDown, -1)
            dgcCbo.MappingName = "HeaderAlign"
            dgcCbo.HeaderText = "对 齐n"
            dgcCbo.Width = 70
            dgcCbo.ReadOnly = False
            dgcCbo.NullText = ""
            dtgTableStyle.GridColumnStyles.Add(dgcCbo)
            With tabHeader.Columns.Item("HeaderAlign")
                .DefaultValue = ""
            End With


            ' The style applies only when its MappingName equals the bound table's name.
            dtgTableStyle.MappingName = tabHeader.TableName
            dtgTableStyle.SelectionBackColor = Color.LightBlue
            dtgTableStyle.AllowSorting = False


            ' Rows are grouped by place and ordered within a place by HeaderOrder. HeaderOrder is
            ' text, but every value from 1001 to 9999 has the same width, so text order equals
            ' numeric order.
            tabHeader.DefaultView.Sort = "HeaderPlace desc,HeaderOrder"
            grdHeader.TableStyles.Clear()
            grdHeader.TableStyles.Add(dtgTableStyle)
        End If

        '--- 初始化数据数组
        '---------------------------------------------------------------

        For intHeaders = 0 To 1
            '--------------------------之所以是笨办法，关键是很少有echo,test的函数，这种方法大约是无可避免
            '--------------------------我已经尽了最大努力，足可对付报表领域的函数处理了
            If intHeaders = 0 Then
                ' The first pass parses the header and the second parses the footer. Each string
                ' is converted to code form and then split into groups by KHStrGetGroup.
                strHeader = pd.PageHeader
                strHeaderName = "页头"
            Else
                strHeader = pd.PageFooter
                strHeaderName = "页脚"
            End If

            strHeader = pd.HeaderFooterValueToCode(strHeader)
            PublicString.KHStrGetGroup(strHeader, strAllHeaderNames)
            '--- 添加行
            For intHeaderNames = 0 To strAllHeaderNames.Length - 1
                ' strParaValue holds the whole group here. Each KHSubstrBetween call below then
                ' reuses it for the argument of the switch it found.
                strParaValue = strAllHeaderNames(intHeaderNames)

                '如果函数内没有属性，则为缺省
                strDealHeader = PublicString.KhDeleteControlChar(strParaValue)
                '------------------------------------------------------
                intCharacter = Math.Max(strDealHeader.IndexOf("[\"), strDealHeader.IndexOf("]"))
                If intCharacter >= 0 And strDealHeader.IndexOf("[\") >= 0 And strDealHeader.IndexOf("[\") < strDealHeader.IndexOf("]") Then
                    PublicString.KHSubstrBetween(strDealHeader, "[\", "]", strHeaderValues, 1, True)
                    If intCharacter < strDealHeader.Length - 1 Then
                        strDealHeader = strDealHeader.Substring(intCharacter + 1)
                    Else
                        strDealHeader = ""
                    End If
                    ' Wrapping in backslashes closes the last switch too, so every switch reads as
                    ' "\x...\". Lowercasing makes switch letters match in either case.
                    strHeaderValues = "\" & strHeaderValues.ToLower & "\"
                Else
                    strHeaderValues = ""
                End If
                '------------------------------------------------------
                If PublicString.KHSubstrBetween(strHeaderValues, "\h", "\", strParaValue, 1, True) Then
                    blnPrint = False
                Else
                    blnPrint = True
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\s", "\", strParaValue, 1, True) Then
                    sngLeftSpace = Val(strParaValue)
                Else
                    sngLeftSpace = 0
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\v", "\", strParaValue, 1, True) Then
                    sngLength = Val(strParaValue)
                    blnMultiCol = True
                Else
                    If PublicString.KHSubstrBetween(strHeaderValues, "\w", "\", strParaValue, 1, True) Then
                        sngLength = Val(strParaValue)
                    Else
                        sngLength = 0
                    End If
                    blnMultiCol = False
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\n", "\", strParaValue, 1, True) Then
                    blnNewLine = True
                Else
                    blnNewLine = False
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\a", "\", strParaValue, 1, True) Then
                    blnMultiRow = True
                Else
                    blnMultiRow = False
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\f", "\", strParaValue, 1, True) Then
                    blnFrame = True
                Else
                    blnFrame = False
                End If
                ' Right alignment is checked before center and center before left, so only the
                ' first switch found counts. Its argument is appended to the alignment word.
                If PublicString.KHSubstrBetween(strHeaderValues, "\r", "\", strParaValue, 1, True) Then
                    strAlign = "右对齐" & strParaValue
                Else
                    If PublicString.KHSubstrBetween(strHeaderValues, "\c", "\", strParaValue, 1, True) Then
                        strAlign = "居中" & strParaValue
                    Else
                        If PublicString.KHSubstrBetween(strHeaderValues, "\l", "\", strParaValue, 1, True) Then
                            strAlign = "左对齐" & strParaValue
                        Else
                            strAlign = ""
                        End If
                    End If
                End If
                If PublicString.KHSubstrBetween(strHeaderValues, "\t", "\", strParaValue, 1, True) Then
                    strFontVal = strParaValue
                Else
                    strFontVal = ""
                End If

                '检查当前表达式是不是内置函数
                If Array.IndexOf(pd.HeaderFooterFieldCodeA, strDealHeader) >= 0 Then
                    strExpression = pd.HeaderFooterCodeToName(strDealHeader)
                    strContent = pd.HeaderFooterCodeToValue(KHShared.KHReplaceVariable(strDealHeader, pd.PageParameterTable))
                Else
                    '不是内置函数，则从对象名称中检索内置函数，找到就可以，没找到再说
                    strContent = strDealHeader
                    strExpression = "[+附加项]"
                    ' Matching is a case-insensitive substring test. Objects are tried before page
                    ' parameters, and the first match wins.
                    For intObjectLen = 0 To tabObject.Rows.Count - 1
                        ' The content and ObjectCode are both lower-cased, so the match ignores case.
                        ' Objects are tried before page parameters, and the first match wins.
                        If strContent.ToLower.IndexOf(tabObject.Rows.Item(intObjectLen).Item("ObjectCode").ToString.ToLower) >= 0 Then
                            strExpression = "[=" & tabObject.Rows.Item(intObjectLen).Item("ObjectName").ToString & "]"
                            Exit For
                        End If
                    Next
                    '--- 后面是页参数
                    If strExpression = "[+附加项]" Then
                        If pd.PageParameterTable Is Nothing = False Then
                            For intParaLen = 0 To pd.PageParameterTable.Rows.Count - 1
                                If strContent.ToLower.IndexOf(pd.PageParameterTable.Rows.Item(intParaLen).Item("ObjectCode").ToString.ToLower) >= 0 Then
                                    strExpression = "[" & "?" & pd.PageParameterTable.Rows.Item(intParaLen).Item("ObjectName").ToString & "]"
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' Values are written as strings into typed columns; Boolean.ToString gives "True"
                ' or "False".
                drDataRow = tabHeader.NewRow
                drDataRow.Item("HeaderCheck") = blnPrint.ToString
                drDataRow.Item("HeaderPlace") = strHeaderName
                drDataRow.Item("HeaderLeftSpace") = sngLeftSpace.ToString
                drDataRow.Item("HeaderLength") = sngLength.ToString
                drDataRow.Item("HeaderMultiCol") = blnMultiCol.ToString
                drDataRow.Item("HeaderNextRow") = blnNewLine.ToString
                drDataRow.Item("HeaderMultiRow") = blnMultiRow.ToString
                drDataRow.Item("HeaderFrame") = blnFrame.ToString
                drDataRow.Item("HeaderAlign") = strAlign
                drDataRow.Item("HeaderFont") = strFontVal
                drDataRow.Item("HeaderExpressions") = strExpression
                drDataRow.Item("HeaderContent") = strContent
                ' Str puts a leading space before positive numbers. The first row gets " 1001",
                ' and each later row gets the next number, so the order follows parse order: the
                ' header first, then the footer.
                drDataRow.Item("HeaderOrder") = Str(1000 + tabHeader.Rows.Count + 1)
                tabHeader.Rows.Add(drDataRow)
            Next
        Next

    End Sub

#End Region

End Class
