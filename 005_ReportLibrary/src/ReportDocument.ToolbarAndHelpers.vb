' Exposes report metadata, a set of layout settings kept as keyed entries inside the PDPropertys
' string, the preview toolbar's click handler and some list and width helpers for this
' PrintDocument subclass. Each layout setter re-reads the stored value through GetPDPropertys and
' writes through PutPDPropertys only when the value differs, then sets IsPaperChange (or
' IsTableChange for RowToColValues), so assigning an unchanged value flags nothing. Button_Click
' chooses a branch from the button's tooltip text. Three branches open the page, field or filter
' dialogs and call RePreview after OK; the fourth sets the start position and margins and then
' calls PrintToFile. ColAutoWidth formats each cell through GetFieldValue and measures it to fill
' per-column width arrays, while DeleteSubstr and DeleteSubstrNotInParent edit comma-separated
' field lists.
Imports System.Drawing
Imports System.Windows.Forms
Imports KHPublicLibrary.PublicString

''' <summary>
''' 报表类
''' </summary>
''' <remarks></remarks>
Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument

    '当前页，如果有分页时，是所在的组页

    Public Property PDPropertys() As String
        Get
            ' The returned string is the store that every RowHeight*, RowSpace* and RowToColValues
            ' property reads and rewrites, so replacing it replaces all of those settings at once.
            Return _PDPropertys
        End Get
        Set(ByVal Value As String)
            ' Assigning the whole string here sets neither IsPaperChange nor IsTableChange, unlike
            ' the individual layout setters below.
            _PDPropertys = Value
        End Set
    End Property

    Public Property ReportCode() As String
        Get
            Return _ReportCode
        End Get
        Set(ByVal Value As String)
            _ReportCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Button_Click passes ReportID to the filter dialog as its FunctionID.
    ''' </summary>
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

    Public Property ReportMemo() As String
        Get
            Return _ReportMemo
        End Get
        Set(ByVal Value As String)
            _ReportMemo = Value
        End Set
    End Property

    ''' <summary>
    ''' Button_Click uses ReportName as the filter dialog's caption.
    ''' </summary>
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal Value As String)
            _ReportName = Value
        End Set
    End Property

    Public Property ReportType() As String
        Get
            Return _ReportType
        End Get
        Set(ByVal Value As String)
            _ReportType = Value
        End Set
    End Property

    Public Property RowHeightMFooter() As Single
        Get
            ' "1.2" is passed to GetPDPropertys as the default text, and CSng converts whatever
            ' text comes back, so stored text that is not a number throws here.
            Return CSng(GetPDPropertys("RowHeightMFooter", PDPropertys, "1.2"))
        End Get
        Set(ByVal Value As Single)
            ' The stored value is read and compared first so that assigning the same number leaves
            ' IsPaperChange as it was; only a real change rewrites the entry.
            Dim sngValue As Single = CSng(GetPDPropertys("RowHeightMFooter", PDPropertys, "1.2"))
            If sngValue <> Value Then
                PutPDPropertys("RowHeightMFooter", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowHeightMGrid() As Single
        Get
            ' Same read, compare and write pattern as RowHeightMFooter, but the grid row height
            ' defaults to "1.4".
            Return CSng(GetPDPropertys("RowHeightMGrid", PDPropertys, "1.4"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowHeightMGrid", PDPropertys, "1.4"))
            If sngValue <> Value Then
                PutPDPropertys("RowHeightMGrid", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowHeightMHeader() As Single
        Get
            Return CSng(GetPDPropertys("RowHeightMHeader", PDPropertys, "1.2"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowHeightMHeader", PDPropertys, "1.2"))
            If sngValue <> Value Then
                PutPDPropertys("RowHeightMHeader", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowHeightMSubTitle() As Single
        Get
            Return CSng(GetPDPropertys("RowHeightMSubTitle", PDPropertys, "1.2"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowHeightMSubTitle", PDPropertys, "1.2"))
            If sngValue <> Value Then
                PutPDPropertys("RowHeightMSubTitle", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowHeightMTitle() As Single
        Get
            ' The title row height defaults to "1.3", while the header, subtitle and footer
            ' default to "1.2".
            Return CSng(GetPDPropertys("RowHeightMTitle", PDPropertys, "1.3"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowHeightMTitle", PDPropertys, "1.3"))
            If sngValue <> Value Then
                PutPDPropertys("RowHeightMTitle", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowSpaceGrid() As Single
        Get
            ' All RowSpace* settings default to "0" and follow the same compare-then-write rule,
            ' setting IsPaperChange on change.
            Return CSng(GetPDPropertys("RowSpaceGrid", PDPropertys, "0"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowSpaceGrid", PDPropertys, "0"))
            If sngValue <> Value Then
                PutPDPropertys("RowSpaceGrid", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowSpaceHeader() As Single
        Get
            Return CSng(GetPDPropertys("RowSpaceHeader", PDPropertys, "0"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowSpaceHeader", PDPropertys, "0"))
            If sngValue <> Value Then
                PutPDPropertys("RowSpaceHeader", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowSpaceSubTitle() As Single
        Get
            Return CSng(GetPDPropertys("RowSpaceSubTitle", PDPropertys, "0"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowSpaceSubTitle", PDPropertys, "0"))
            If sngValue <> Value Then
                PutPDPropertys("RowSpaceSubTitle", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowSpaceTitle() As Single
        Get
            Return CSng(GetPDPropertys("RowSpaceTitle", PDPropertys, "0"))
        End Get
        Set(ByVal Value As Single)
            Dim sngValue As Single = CSng(GetPDPropertys("RowSpaceTitle", PDPropertys, "0"))
            If sngValue <> Value Then
                PutPDPropertys("RowSpaceTitle", Value.ToString(), PDPropertys)
                IsPaperChange = True
            End If
        End Set
    End Property

    Public Property RowToColValues() As String
        Get
            ' Kept as raw text with no numeric conversion; an absent entry reads back as the ""
            ' default.
            Return GetPDPropertys("RowToColValues", PDPropertys, "")
        End Get
        Set(ByVal Value As String)
            Dim strValue As String = GetPDPropertys("RowToColValues", PDPropertys, "")
            If strValue <> Value Then
                PutPDPropertys("RowToColValues", Value, PDPropertys)
                ' This setting sets IsTableChange instead of IsPaperChange, the only one in this
                ' file to do so.
                IsTableChange = True
            End If
        End Set
    End Property

    Public Property SystemID() As Integer
        Get
            Return _SystemID
        End Get
        Set(ByVal Value As Integer)
            _SystemID = Value
        End Set
    End Property

    Public Property SystemName() As String
        Get
            Return _SystemName
        End Get
        Set(ByVal Value As String)
            _SystemName = Value
        End Set
    End Property

    Public Property TabPaper() As DataTable
        Get
            Return _tabPaper
        End Get
        Set(ByVal Value As DataTable)
            _tabPaper = Value
        End Set
    End Property

    ''' <summary>
    ''' 工具栏按钮点击
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' The branch is chosen by exact tooltip text, so changing a button's tooltip removes its
        ' action; buttons with any other text do nothing.
        If e.Button.ToolTipText = "页面设置" Then
            Dim frmPage As New FrmReportPage
            ' The dialog receives this document itself, so it changes the settings on this object
            ' directly; RePreview runs only when it closes with OK.
            frmPage.pd = Me
            frmPage.ShowDialog()
            If frmPage.DialogResult = DialogResult.OK Then RePreview()
            ' Forms shown with ShowDialog are not disposed when they close, so each branch
            ' disposes its dialog explicitly.
            frmPage.Dispose()
        ElseIf e.Button.ToolTipText = "项目设置" Then
            Dim frmField As New FrmReportField
            frmField.pd = Me
            frmField.ShowDialog()
            If frmField.DialogResult = DialogResult.OK Then RePreview()
            frmField.Dispose()
        ElseIf e.Button.ToolTipText = "过滤条件" Then
            Dim frmFind As New FrmFieldFind
            Dim tabField As New DataTable
            Dim Separators() As Char
            Dim strFields() As String
            Dim strColumns As String
            Dim drField As DataRow
            Dim I As Integer
            Separators = New Char() {","c}
            ' The candidate list starts with the grid print fields in the order returned by
            ' GridFieldStyleSort, split on commas.
            strFields = GridFieldStyleSort(GridPrintFields).Split(Separators)
            strColumns = "TableCode=System.String,FieldCode=System.String,FieldCodeAS=System.String,FieldName=System.String,FieldDataSource=System.String,FieldObjectType=System.String"
            KHDataLibrary.TableDataHelper.KHTableAddColumn(tabField, strColumns)
            ' With FieldCodeAS as the primary key, a field name that appears twice in the list
            ' makes Rows.Add throw a ConstraintException.
            tabField.PrimaryKey = New DataColumn() {tabField.Columns("FieldCodeAS")}
            With PageTable
                ' Every PageTable column not yet in the list is appended (growing the array by one
                ' each time), so the filter offers all table columns, with the grid fields first.
                For I = 0 To .Columns.Count - 1
                    If KHArrayIndexof(strFields, .Columns(I).ColumnName) = -1 Then
                        ReDim Preserve strFields(strFields.Length)
                        strFields(strFields.Length - 1) = .Columns(I).ColumnName
                    End If
                Next
                For I = 0 To strFields.Length - 1
                    ' Only names that are real PageTable columns become rows, so a grid field
                    ' missing from the table is silently left out of the filter.
                    If .Columns.IndexOf(strFields(I)) >= 0 Then
                        drField = tabField.NewRow
                        drField("TableCode") = ""
                        drField("FieldCode") = strFields(I)
                        drField("FieldCodeAS") = strFields(I)
                        ' The display name is looked up in GridSelectStyle and falls back to the
                        ' field code itself.
                        drField("FieldName") = GetSelectStyle(strFields(I), GridSelectStyle, strFields(I))
                        drField("FieldDataSource") = ""
                        ' The .NET type name, such as "Int32" or "DateTime", is passed on as the
                        ' field's object type.
                        drField("FieldObjectType") = .Columns(strFields(I)).DataType.Name
                        tabField.Rows.Add(drField)
                    End If
                Next
            End With
            frmFind.Text = ReportName
            frmFind.StartPosition = FormStartPosition.CenterParent
            frmFind.ShowInTaskbar = False
            frmFind.FunctionID = ReportID
            frmFind.UserID = 2
            frmFind.tabData = PageTable
            frmFind.tabField = tabField
            frmFind.ResourceManage = Nothing
            frmFind.ShowDialog()
            If frmFind.DialogResult = DialogResult.OK Then
                ' The condition built by the dialog becomes GridPrintWhere, and it applies from
                ' the following RePreview onward.
                GridPrintWhere = frmFind.ReturnSql
                RePreview()
            End If
            frmFind.Dispose()
        ElseIf e.Button.ToolTipText = "输出到文件" Then
            Dim intCol, intPage, intWidth As Integer
            ' Sheets needed as a ceiling division of logical pages (PageNumberTotal times
            ' PageNumberPagination) by the slots on one sheet (mPaperRows times mPaperCols): for
            ' 10 logical pages and 4 slots, Int(9/4)+1 = 3; for 0 pages, Int(-0.25)+1 = 0, because
            ' Int rounds down.
            PaperNumberTotal = Int((PageNumberTotal * PageNumberPagination - 1) / (mPaperRows * mPaperCols)) + 1
            PaperNumberStart = 0
            PaperNumberEnd = 1000000
            ' The starting sheet times the slots per sheet is split into a page number and a
            ' horizontal slice: sheet 3 with 4 slots and pagination 2 gives 12, so page 6 and
            ' slice 0. With PaperNumberStart at 0, both results are 0.
            PageNumberCurrent = Int(PaperNumberStart * (mPaperRows * mPaperCols) / PageNumberPagination)
            PageNumberPaginationCurrent = (PaperNumberStart * (mPaperRows * mPaperCols)) Mod PageNumberPagination
            ' With PageNumberCurrent at 0, this yields -1.
            GridRowCurrent = PageNumberCurrent * (GridPrintRows - 1) - 1
            PageNameCurrent = 0
            intPage = 0
            intWidth = 0
            ' Columns are laid out left to right, and a new slice starts whenever adding a column
            ' would exceed LabelPrintWidth. For example, with widths 40, 50 and 30 and a label
            ' width of 80, slice 1 starts at column 1. The loop stops at the first column of the
            ' target slice, and for slice 0 that is column 0 on the first pass. If the slice is
            ' never reached, GridColCurrent keeps its old value.
            For intCol = 0 To GridPrintFieldA.Length - 1
                If intPage = PageNumberPaginationCurrent Then
                    GridColCurrent = intCol
                    Exit For
                End If
                If intWidth + GridColumnPrintWidth(intCol) > LabelPrintWidth Then
                    intPage = intPage + 1
                    If intPage = PageNumberPaginationCurrent Then
                        GridColCurrent = intCol
                        Exit For
                    End If
                    intWidth = GridColumnPrintWidth(intCol)
                Else
                    intWidth = intWidth + GridColumnPrintWidth(intCol)
                End If
            Next
            MarginBoundsLeft = 3
            MarginBoundsTop = 3
            ' File output uses a fixed 3-unit left and top offset. The right and bottom bounds are
            ' the paper size (width and height swapped when Landscape is set) minus both printer
            ' margins, plus twice the offset: for example, 827 - 100 - 100 + 6 = 633.
            MarginBoundsRight = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Height, DefaultPageSettings.PaperSize.Width) - DefaultPageSettings.Margins.Right - DefaultPageSettings.Margins.Left + MarginBoundsLeft * 2
            MarginBoundsBottom = IIf(DefaultPageSettings.Landscape, DefaultPageSettings.PaperSize.Width, DefaultPageSettings.PaperSize.Height) - DefaultPageSettings.Margins.Bottom - DefaultPageSettings.Margins.Top + MarginBoundsTop * 2
            ' The flag is set before PrintToFile is called.
            IsPrintToFile = True
            PrintToFile()
        End If
    End Sub

    ''' <summary>
    ''' 从逗号分隔的父串中删除子串
    ''' </summary>
    ''' <remarks></remarks>
    Function DeleteSubstr(ByVal strSubstr As String, ByVal strParent As String) As String
        Dim intI As Integer
        ' Returns only the first whole-item match removed. Wrapping the parent in commas stops "b"
        ' from matching inside "ab": "a,b,c" becomes ",a,b,c,", the match at index 2 is cut out to
        ' give ",a,c,", and stripping the edge commas gives "a,c".
        DeleteSubstr = strParent
        ' A Nothing parent returns Nothing, and an empty substring returns the parent unchanged.
        If strParent Is Nothing OrElse Len(strSubstr) = 0 Then Exit Function
        strParent = "," & strParent & ","
        intI = strParent.IndexOf("," & strSubstr & ",")
        If intI >= 0 Then strParent = strParent.Substring(0, intI) & strParent.Substring(intI + Len(strSubstr) + 1, Len(strParent) - intI - Len(strSubstr) - 1)
        ' When the only item is removed, for example "b", what is left is ",", which becomes ""
        ' here and returns at once.
        If strParent.Length > 0 AndAlso strParent.Substring(strParent.Length() - 1, 1) = "," Then strParent = strParent.Substring(0, strParent.Length() - 1)
        If strParent.Length() <= 0 Then
            DeleteSubstr = strParent : Exit Function
        End If
        If strParent.Substring(0, 1) = "," Then
            strParent = strParent.Substring(1, strParent.Length() - 1)
        End If
        Return strParent
    End Function

    ''' <summary>
    ''' 删除不在父串里的字符串
    ''' </summary>
    ''' <param name="strSubstrs">子串</param>
    ''' <param name="strParents">控件串, 可以含等号, 效等号后面的值的子串, 冒号后面为格式化或汇总控制串</param>
    ''' <param name="strValues">要显示的值串,可以没有</param>
    ''' <returns></returns>
    ''' <remarks>严格判断等号后面的值</remarks>
    Function DeleteSubstrNotInParent(ByVal strSubstrs As String, ByVal strParents As String, _
        Optional ByVal strValues As String = Nothing, Optional ByVal blnReturnControlStr As Boolean = False) As String
        ' Keeps each item of strSubstrs whose field name is a whole item of strParents, joining
        ' the kept items with commas in input order. When strValues is given and the item has an
        ' "=value" part, that value must also be a whole item of strValues. An empty strSubstrs or
        ' strParents returns "".
        Dim Separators(0) As Char
        Dim strSs() As String
        Dim strS, strP2, strS1, strS2 As String
        Dim Ls, I, J As Integer
        DeleteSubstrNotInParent = ""
        If Len(strSubstrs) = 0 OrElse Len(strParents) = 0 Then
            Exit Function
        End If
        Separators(0) = ","
        strSs = strSubstrs.Split(Separators)
        For I = 0 To strSs.Length - 1
            strS = strSs(I).Trim
            If Len(strS) <= 0 Then Continue For
            ' The item is split at its first "=": strS2 receives the value after it ("" if the "="
            ' is last or absent), and strS keeps the part before it.
            Ls = strS.IndexOf("=")
            If Ls >= 0 Then
                If Ls < strS.Length - 1 Then
                    strS2 = strS.Substring(Ls + 1) 'strS = "a1:sum=a2,控制串" 中的a2
                Else
                    strS2 = ""
                End If
                strS = strS.Substring(0, Ls)    'strS = "a1:sum=a2,控制串" 中的"a1:sum"
            Else
                strS2 = "" 'strS = "控制串" 中的""
            End If
            Ls = strS.IndexOf(":")
            If Ls < 0 Then
                Ls = strS.IndexOf("=")
            End If
            ' The field name ends at the first ":", and strP2 keeps the colon and what follows,
            ' for example ":sum", so a summary or format suffix survives the rebuild.
            If Ls >= 0 Then
                strS1 = strS.Substring(0, Ls)   'strS = "a1:sum=a2,控制串" 中的"a1"
                strP2 = strS.Substring(Ls)      'strS = "a1:sum=a2,控制串" 中的":sum"
            Else
                strS1 = strS '"a1"
                strP2 = "" '""
            End If
            ' The pattern matches square brackets and the " asc"/" desc" words, so "[a1] desc" is
            ' compared as "a1".
            strS = KHReplacestr(strS1, "\[|\]| asc\b| desc\b", "", True)
            J = KHFindstrIndex("," & strParents & ",", "," & strS & ",", True)
            If J >= 0 Then
                ' In VB, "=" with Nothing also matches an empty string, so an empty strValues also
                ' skips the value check. In that case, any "=value" part is dropped, and
                ' "a1:sum=a2" returns "a1:sum".
                If strValues = Nothing OrElse Len(strS2) = 0 Then   '只严格判断当前子串，不判断值 或 子串中没有值
                    ' blnReturnControlStr chooses between the raw field text (brackets and sort
                    ' words kept) and the stripped name.
                    DeleteSubstrNotInParent = DeleteSubstrNotInParent & IIf(Len(DeleteSubstrNotInParent) = 0, "", ",") & IIf(blnReturnControlStr, strS1, strS) & strP2
                    Continue For
                End If

                strS = KHReplacestr(strS2, "\[|\]| asc\b| desc\b", "", True)
                J = KHFindstrIndex("," & strValues & ",", "," & strS & ",", True) '也严格判断，要求值在串里
                If J >= 0 Then   '严格判断当前子串，判断值也在里面
                    ' The item is rebuilt as field, suffix, "=", then value. If the value is not
                    ' in strValues, the whole item is dropped rather than returned without its
                    ' value.
                    DeleteSubstrNotInParent = DeleteSubstrNotInParent & IIf(Len(DeleteSubstrNotInParent) = 0, "", ",") & strS1 & strP2 & "=" & IIf(blnReturnControlStr, strS2, strS)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' 根据表格内容计算各列的宽度和格式
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ColAutoWidth(ByVal TabTemp As DataTable, ByVal ColumnName() As String, ByVal ColumnStyle() As String, _
        ByRef ColumnDataType() As String, ByRef ColumnAlign() As String, ByRef ColumnDataDec() As Integer, _
        ByRef ColumnIsFormat() As Boolean, ByRef ColumnIsNoRowLine() As Boolean, _
        ByRef ColumnHeaderWidth() As Integer, ByRef ColumnOptimizationWidth() As Integer, ByRef ColumnContentWidth() As Integer, _
        ByRef ColumnMaxLength() As Integer, _
        ByVal FontTemp As Font, ByVal g As Graphics, ByVal selectStyle As String) As Boolean
        ' Fills the ByRef arrays by position in ColumnName and returns True. Any exception returns
        ' False, and the arrays may then be only partly filled. IntA is reused to hold one width
        ' per row for each column in turn.
        Dim I, J, K, L, Lr, Lc As Integer
        Dim strColumn, strFieldValue As String
        Dim IntA() As Integer

        Try
            With TabTemp
                Lr = .Rows.Count - 1 : Lc = ColumnName.Length - 1
                ' ReDim gives the caller fresh arrays sized to the column count, so any previous
                ' contents are discarded.
                ReDim IntA(Lr), ColumnDataType(Lc), ColumnAlign(Lc), ColumnDataDec(Lc), ColumnIsFormat(Lc), ColumnIsNoRowLine(Lc), _
                    ColumnHeaderWidth(Lc), ColumnOptimizationWidth(Lc), ColumnContentWidth(Lc), ColumnMaxLength(Lc)
                For K = 0 To Lc
                    strColumn = ColumnName(K)
                    ' A name missing from the table makes IndexOf return -1, and Columns(-1)
                    ' throws, which ends in the False return.
                    I = .Columns.IndexOf(strColumn)
                    ColumnDataType(K) = .Columns(I).DataType.Name '获取类型
                    ColumnHeaderWidth(K) = KHStringPrintWidth(g, FontTemp, ColumnStyle(K)) '获取表头最大宽度
                    ' MaxLength is read as a character count and turned into a width by measuring
                    ' that many characters (spaces ending in "A") with FontGrid; for example, 5
                    ' measures "    A".
                    ColumnMaxLength(K) = Val(GetSelectStyle(ColumnName(K) & ".MaxLength", selectStyle, "0"))
                    If ColumnMaxLength(K) > 0 Then _
                        ColumnMaxLength(K) = KHStringPrintWidth(g, FontGrid, _
                            Space(IIf(ColumnMaxLength(K) <= 0, 1000, ColumnMaxLength(K)) - 1) & "A") '获取最大长度
                    ColumnAlign(K) = GetSelectStyle(ColumnName(K) & ".Align", selectStyle, "") '获取对齐方式
                    ' Without an Align style, types listed in cstrDataTypeNameNumber get right
                    ' alignment and all others get left alignment.
                    If Len(ColumnAlign(K)) = 0 Then  'select style里面没有,默认为右对齐
                        '数字
                        If ("," & cstrDataTypeNameNumber & ",").IndexOf("," & ColumnDataType(K) & ",") >= 0 Then
                            ColumnAlign(K) = "右对齐"
                        Else
                            ColumnAlign(K) = "左对齐"
                        End If
                    End If
                    ' The default -1 means GetFieldValue leaves numbers unformatted; the IsFormat
                    ' and IsNoRowLine texts are converted to Boolean on assignment.
                    ColumnDataDec(K) = Val(GetSelectStyle(ColumnName(K) & ".FieldDec", selectStyle, "-1")) '获取精度
                    ColumnIsFormat(K) = GetSelectStyle(ColumnName(K) & ".IsFormat", selectStyle, "False") '是否格式化
                    ColumnIsNoRowLine(K) = GetSelectStyle(ColumnName(K) & ".IsNoRowLine", selectStyle, "False") '是否不画边框横线
                    J = 0
                    ' Each cell is formatted as it would print and then measured. The widest
                    ' result becomes the content width, and each row's width is kept in IntA.
                    For I = 0 To Lr
                        strFieldValue = GetFieldValue(ColumnDataType(K), ColumnDataDec(K), ColumnIsFormat(K), .Rows(I)(strColumn).ToString)
                        L = KHStringPrintWidth(g, FontTemp, strFieldValue)
                        IntA(I) = L
                        If L > J Then J = L
                    Next
                    ColumnContentWidth(K) = J
                    J = Math.Max(ColumnHeaderWidth(K), ColumnContentWidth(K))

                    '按内容调整
                    If ",Int16,Int32,Int64,Single,Double,Decimal,DateTime,Boolean,".IndexOf("," & ColumnDataType(K) & ",") >= 0 Then
                        '如果宽度设置为按内容调整或智能调整,并且字段类型为数字的时候或时间类型
                        ColumnHeaderWidth(K) = J : ColumnOptimizationWidth(K) = ColumnContentWidth(K)
                    Else
                        ' For other types, the optimized width is taken from the sorted row widths
                        ' at index Int(Lr * cSngOptimizationRowPercent). With no rows, IntA is
                        ' empty and the header or content maximum is used.
                        If IntA.Length > 0 Then
                            Array.Sort(IntA)
                            ColumnOptimizationWidth(K) = IntA(Int(Lr * cSngOptimizationRowPercent))   '调整宽度
                            ' When PaperCols is not 1, the header width is raised to at least the
                            ' median cell width; for 11 rows, Int(10 * 0.5) gives index 5.
                            If PaperCols <> 1 Then _
                                ColumnHeaderWidth(K) = Math.Max(IntA(Int(Lr * 0.5)), ColumnHeaderWidth(K))
                        Else
                            ColumnOptimizationWidth(K) = J
                        End If
                        ' A positive MaxLength overrides all three widths with the larger of the
                        ' MaxLength width and the header width.
                        If ColumnMaxLength(K) > 0 Then
                            L = Math.Max(ColumnMaxLength(K), ColumnHeaderWidth(K))
                            ColumnHeaderWidth(K) = L : ColumnOptimizationWidth(K) = L : ColumnContentWidth(K) = L
                        End If
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 摧毁类
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Everything is released when Dispose is called (not from the finalizer, which passes
        ' False), and any exception is swallowed.
        Try
            If disposing Then
                If AddedButtonsImageList IsNot Nothing Then AddedButtonsImageList.Dispose()
                If components IsNot Nothing Then components.Dispose()
                If pdlg IsNot Nothing Then pdlg.Dispose()
                If _PageTable IsNot Nothing Then _PageTable.Dispose()
                If mPageTable IsNot Nothing Then mPageTable.Dispose()
                If _PageImage IsNot Nothing Then _PageImage.Dispose()
                ' The table assigned through TabPaper is disposed here along with the document.
                If _tabPaper IsNot Nothing Then _tabPaper.Dispose()
                If _PageParameterTable IsNot Nothing Then _PageParameterTable.Dispose()
            End If
            MyBase.Dispose(disposing)
            System.GC.SuppressFinalize(Me)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 获取格式化的字段值
    ''' </summary>
    ''' <param name="strDataType">数据类型, DateTime, Decimal ...</param>
    ''' <param name="strDataDec">精度,负数代表不格式化</param>
    ''' <param name="blnIsFormat">是否带千分位分割符</param>
    ''' <param name="strFieldValue">字段值</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetFieldValue(ByVal strDataType As String, ByVal strDataDec As Integer, ByVal blnIsFormat As Boolean, ByVal strFieldValue As String) As String
        ' The input text is returned unchanged unless one of the two cases below applies.
        GetFieldValue = strFieldValue
        ' For DateTime columns, only the exact suffix " 0:00:00" is removed, leaving the date
        ' part, so a midnight time written as "00:00:00" keeps its time.
        If strDataType = cstrDataTypeNameDataTime AndAlso Len(GetFieldValue) > 8 Then '整个数据类型为时间的时候才处理
            If GetFieldValue.Substring(GetFieldValue.Length - 8, 8) = " 0:00:00" Then
                GetFieldValue = GetFieldValue.Substring(0, GetFieldValue.Length - 8)
            End If
        ElseIf strDataDec >= 0 AndAlso IsNumeric(GetFieldValue) Then
            ' Zero prints as a blank cell, whatever the precision.
            If Val(GetFieldValue) = 0 Then
                GetFieldValue = ""
            Else
                If blnIsFormat Then
                    ' Uses thousands separators with as many decimals as strDataDec, capped at 10
                    ' by the ten-zero string; for example, 1234.5 with precision 2 gives
                    ' "1,234.50".
                    GetFieldValue = Decimal.Parse(GetFieldValue).ToString("###,###,###,###,###,##0" & IIf(strDataDec = 0, "", "." & Left("0000000000", strDataDec)))
                Else
                    ' Without separators, precision 0 rounds to a whole number; for example,
                    ' 1234.56 gives "1235".
                    GetFieldValue = Decimal.Parse(GetFieldValue).ToString(IIf(strDataDec = 0, "0", "0." & Left("0000000000", strDataDec)))
                End If
            End If
        End If
    End Function


End Class
