' Prepares the report table and the layout figures that printing reads, returning False with a
' warning when the setup cannot be printed. It gives every row a sort key in "B排序项目" of the form
' "1xxxxx/1xxxxxx", where the first six characters name a page group and the rest give the
' position inside it. It appends group subtotal rows and fits the column widths to the paper,
' possibly several labels across and down one sheet. It splits over-wide cells into continuation
' rows, then cuts the rows into pages with page-total and blank filler rows. The work runs in
' place on mPageTable and the Grid* width arrays, and mPageTable is rebuilt through KHTableCopy
' with the two key columns after the stages that append rows.
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports KHPublicLibrary.KHShared
Imports KHDataLibrary.TableDataHelper
Imports KHPublicLibrary.PublicString
Imports LordeVia.PrintOther
Imports LordeVia.FormInput
Imports KHCSharpLibrary.RegistryHelper

Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument


    ''' <summary>
    ''' Each stage reads the results of the stages before it: the subtotal pass needs the first sort
    ''' keys, fitting the widths needs the header and content widths, folding needs the final print
    ''' widths, and paging needs GridPrintRows. The steps cannot be reordered.
    ''' </summary>
    Private Function PrintSetupPaper() As Boolean
        Dim blnIsFold As Boolean = False
        Dim strb As String
        Dim strc As String
        Dim i As Integer
        Dim intCount As Integer
        Dim intRowCount As Integer
        Dim intColCount As Integer
        Dim intPage As Integer
        Dim intLine As Integer
        Dim intTotal As Integer
        Dim intPageTotal As Integer
        Dim intPageNumberRow As Integer
        Dim dr As DataRow
        ' This measuring surface is disposed in the Finally block on every exit path, including
        ' the early returns.
        Dim g As Graphics = pdlg.CreateGraphics()
        ' Gives the upper limit on a column's width: the printed width of GridMaxColCharNumber
        ' characters in the grid font, or of 1000 characters when that setting is zero or
        ' negative. For example, a setting of 20 measures 19 spaces followed by "A".
        Dim intMaxColWidth As Integer = KHStringPrintWidth(g, FontGrid, Space(IIf(GridMaxColCharNumber <= 0, 1000, GridMaxColCharNumber) - 1) & "A")
        Dim intStringWidth As Integer
        Dim intCharWidth As Integer
        ' One character's width, used as the step when a column's optimization width is reduced
        ' one character at a time during width fitting.
        Dim intOneCharWidth As Integer = KHStringPrintWidth(g, FontGrid, "A")

        Dim blnFinishSumTotalField As Boolean

        Try
            mPageTitle = KHReplaceVariable(PageTitle, PageParameterTable)
            mPageSubTitle = KHReplaceVariable(PageSubTitle, PageParameterTable)
            ' The header and footer properties are stored back in code form. Only the m-prefixed
            ' copies hold the values after variables are replaced, and those copies are what the
            ' later height calculations measure.
            PageHeader = HeaderFooterValueToCode(PageHeader)
            PageFooter = HeaderFooterValueToCode(PageFooter)
            mPageHeader = HeaderFooterCodeToValue(KHReplaceVariable(PageHeader, PageParameterTable))
            mPageFooter = HeaderFooterCodeToValue(KHReplaceVariable(PageFooter, PageParameterTable))

            ' A missing table fails quietly. The configuration checks that follow warn the user,
            ' and every one of them returns before the wait cursor is set.
            If mPageTable Is Nothing Then
                Return False
            End If
            If mGridPrintFields = Nothing Then
                MessageBox.Show("没有设定报表的打印项目!", "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            If GridPrintFieldA Is Nothing Then
                MessageBox.Show("没有可打印的表格数据项目!", "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' With automatic row numbering, a single print field is treated the same as having no
            ' printable data field.
            If Me.GridIsRowAutoNumber AndAlso GridPrintFieldA.Length <= 1 Then
                MessageBox.Show("没有可打印的表格数据项目!", "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' Every return after this point, including the Catch block, restores the default
            ' cursor first.
            Me.pdlg.Cursor = Cursors.WaitCursor

            ' 0--顺序号

            With mPageTable
                If .Rows.Count > 0 Then
                    If Len(mGridPaginationFields) > 0 Then
                        ' The pagination stage: rows are grouped by the joined pagination field
                        ' values, and each group is later printed starting on its own page.
                        pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ": 11> " & "正" & "在" & "按" & "(" & mGridPaginationFields & ")" & "关" & "键" & "字" & "段" & "组" & "分" & "页" & "......")
                        intLine = .Rows.Count - 1
                        intPageTotal = 0
                        ' A group changes only when a row's joined key differs from the row just
                        ' before it. The table must therefore already be ordered by these fields,
                        ' or a value that comes back later starts a new group.
                        strc = JoinFieldValue(.Rows(0), GridPaginationFieldA, GridPaginationFieldPosA, GridPaginationFieldLenA, Nothing, Nothing)
                        intTotal = 0
                        For intRowCount = 0 To intLine
                            strb = JoinFieldValue(.Rows(intRowCount), GridPaginationFieldA, GridPaginationFieldPosA, GridPaginationFieldLenA, Nothing, Nothing)
                            If strb <> strc Then
                                strc = strb
                                intPageTotal = intPageTotal + 1
                                intTotal = 0
                            End If
                            ' The sequence number counts across the whole table and is not reset
                            ' for each group.
                            .Rows(intRowCount).Item("序号") = CStr(intRowCount + 1)
                            ' The fixed offsets keep both parts of the key a constant length, so
                            ' comparing the keys as strings gives page order and then row order.
                            ' For example, the third row of the second group gets
                            ' "100002/1000003".
                            .Rows(intRowCount).Item("B排序项目") = CStr(100000 + intPageTotal + 1) & "/" & CStr(1000000 + intTotal + 1)
                            intTotal = intTotal + 1
                        Next intRowCount
                        .AcceptChanges()
                    Else
                        intLine = .Rows.Count - 1
                        For intRowCount = 0 To intLine
                            .Rows(intRowCount).Item("序号") = CStr(intRowCount + 1)
                            ' Without pagination fields, every row falls into the single group
                            ' 100001 and keeps its table order.
                            .Rows(intRowCount).Item("B排序项目") = CStr(100001) & "/" & CStr(1000000 + intRowCount + 1)
                        Next intRowCount
                    End If
                End If
            End With

            ' 1--计算中文大写字段和

            GridChineseFieldNumber = 0
            If Len(mGridChineseField) > 0 Then
                With mPageTable
                    intLine = .Rows.Count - 1
                    For intRowCount = 0 To intLine
                        ' Val turns text that is not numeric into 0, so blank or text cells add
                        ' nothing to this total.
                        GridChineseFieldNumber = GridChineseFieldNumber + Val(.Rows(intRowCount)(mGridChineseField).ToString)
                    Next intRowCount
                End With
            End If

            ' 2--计算合计项
            If Len(mGridTotalFields) > 0 AndAlso Len(mGridSumFields) > 0 AndAlso mPageTable.Rows.Count > 0 Then
                ' Subtotals are built from the longest prefix of the sum fields down to the first
                ' field alone. Each pass adds one row for every run of consecutive rows that share
                ' the prefix values.
                pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ": 12> " & "正" & "在" & "进" & "行" & "计" & "算" & "总" & "计" & "......")
                ' intCharWidth picks a 4-character slot in cstrSumFieldName for each pass. The
                ' slot starts at 1 when there is a single sum field and at 0 otherwise, and it
                ' moves up by one per pass. For example, three sum fields use slots 0, 1 and 2 for
                ' their passes.
                If GridSumFieldA.Length = 1 Then
                    intCharWidth = GridSumFieldA.Length
                Else
                    intCharWidth = 0
                End If
                With mPageTable
                    ' The last row index is captured only once, before any pass. Subtotal rows
                    ' appended by one pass therefore fall outside the scan range of every later
                    ' pass and are never totalled again.
                    intLine = .Rows.Count - 1
                    intTotal = GridTotalFieldNumberA.Length - 1
                    For intColCount = GridSumFieldA.Length - 1 To 0 Step -1
                        ' This array holds the first intColCount+1 sum fields, which form the
                        ' grouping key for the current pass.
                        Dim strFieldName(intColCount) As String
                        System.Array.Copy(GridSumFieldA, strFieldName, intColCount + 1)
                        intRowCount = 0
                        Do While intRowCount <= intLine
                            strc = JoinFieldValue(.Rows(intRowCount), strFieldName, GridSumFieldPosA, GridSumFieldLenA, Nothing, Nothing)
                            ' The running totals are reset at the start of each run.
                            For i = 0 To intTotal
                                GridTotalFieldNumberA(i) = 0
                            Next i
                            Do While intRowCount <= intLine AndAlso
                                        JoinFieldValue(.Rows(intRowCount), strFieldName, GridSumFieldPosA, GridSumFieldLenA, Nothing, Nothing) = strc

                                For i = 0 To intTotal
                                    GridTotalFieldNumberA(i) = GridTotalFieldNumberA(i) + Val(.Rows(intRowCount)(GridTotalFieldA(i)).ToString)
                                Next i
                                ' intPage ends the run pointing at the run's last row. The new
                                ' subtotal row borrows that row's sort key, so it stays in the
                                ' same page group and next to the rows it sums.
                                intPage = intRowCount
                                intRowCount = intRowCount + 1
                            Loop

                            dr = .NewRow
                            For i = 0 To intTotal
                                dr(GridTotalFieldA(i)) = GridTotalFieldNumberA(i)
                            Next i
                            ' The subtotal label is written into the grouping field's own column
                            ' when that field is printed. Otherwise it goes into
                            ' GridTotalFieldName, if one is set.
                            If System.Array.IndexOf(GridPrintFieldA, GridSumFieldA(intColCount)) >= 0 Then
                                dr(GridSumFieldA(intColCount)) = cstrSumFieldName.Substring(intCharWidth * 4 + 1, 2)
                            Else
                                If Len(GridTotalFieldName) > 0 Then
                                    dr(GridTotalFieldName) = cstrSumFieldName.Substring(intCharWidth * 4 + 1, 2)
                                End If
                            End If

                            dr("B排序项目") = .Rows(intPage).Item("B排序项目")
                            ' On the final pass, when the first sum field name is empty, the row
                            ' kind begins with "Y". Later steps treat that kind specially: it is
                            ' moved to the end of its page, and a trailing row whose kind starts
                            ' with a letter may be dropped.
                            If intColCount = 0 AndAlso Len(GridSumFieldA(0)) = 0 Then
                                dr("C合计性质") = "Y" & cstrSumFieldName.Substring(intCharWidth * 4 + 1, 2) & "项"
                            Else
                                dr("C合计性质") = cstrSumFieldName.Substring(intCharWidth * 4, 3) & "项"
                            End If
                            .Rows.Add(dr)
                        Loop
                        intCharWidth = intCharWidth + 1
                    Next intColCount
                    .AcceptChanges()
                End With
            End If

            ' 3--分析报表的列宽

            If GridPrintFieldA Is Nothing Then

            Else
                ' These three arrays are rebuilt for each call, one entry per print field.
                ReDim GridSelectStyleA(GridPrintFieldA.Length - 1)
                ReDim GridPrintFieldGroupA(GridPrintFieldA.Length - 1)
                ReDim GridPrintFieldTitleA(GridPrintFieldA.Length - 1)
                IsPrintFieldGroup = False
                For i = 0 To GridPrintFieldA.Length - 1
                    ' 得到输出的标题的属性
                    GridSelectStyleA(i) = GetSelectStyle(GridPrintFieldA(i), mGridSelectStyle, GridPrintFieldA(i))

                    ' 计算标题的实际宽度
                    GridPrintFieldTitleA(i) = GridSelectStyleA(i)
                    ' A ".Group" style marks a grouped header. Its text, with spaces removed, is
                    ' cut from the front or the back of the title. For example, group "A B" with
                    ' title "ABx" leaves "x" to print beneath the group.
                    GridPrintFieldGroupA(i) = GetSelectStyle(GridPrintFieldA(i) & ".Group", mGridSelectStyle, "")
                    If Len(GridPrintFieldGroupA(i)) > 0 Then
                        ' Grouped headers take an extra header row, so IsPrintFieldGroup later
                        ' removes one grid row from each page.
                        IsPrintFieldGroup = True
                        strb = ""
                        For intRowCount = 0 To GridPrintFieldGroupA(i).Length - 1
                            If GridPrintFieldGroupA(i).Substring(intRowCount, 1) <> " " Then
                                strb = strb & GridPrintFieldGroupA(i).Substring(intRowCount, 1)
                            End If
                        Next intRowCount
                        If GridSelectStyleA(i).StartsWith(strb) Then
                            GridPrintFieldTitleA(i) = GridSelectStyleA(i).Substring(Len(strb))
                        Else
                            If GridSelectStyleA(i).EndsWith(strb) Then
                                GridPrintFieldTitleA(i) = GridSelectStyleA(i).Substring(0, Len(GridSelectStyleA(i)) - Len(strb))
                            End If
                        End If
                    End If
                Next i

                pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ": 9> " & "正" & "在" & "自" & "动" & "调" & "整" & "表" & "格" & "列" & "宽" & "度" & "........")
                ' The header, optimization, content and maximum-length width arrays read below are
                ' all passed to this call.
                ColAutoWidth(mPageTable,
                                GridPrintFieldA, GridPrintFieldTitleA,
                                GridColumnDataType, GridColumnAlign, GridColumnDataDec, GridColumnIsFormat,
                                GridColumnIsNoRowLine, GridColumnHeaderWidth, GridColumnOptimizationWidth,
                                GridColumnContentWidth, GridColumnMaxLength, FontGrid, g,
                                mGridSelectStyle)
                ReDim GridColumnPrintWidth(GridPrintFieldA.Length - 1)
            End If

            intPageTotal = mPageTable.Rows.Count
            ' When the grand total is not wanted but page totals are, the last row is removed if
            ' its kind starts with a letter. Kinds that start with a digit compare lower than "A",
            ' so they are kept.
            If Not GridIsSumTotal _
                        AndAlso Me.GridIsPageTotal AndAlso mPageTable.Rows.Count > 0 _
                        AndAlso mPageTable.Rows(mPageTable.Rows.Count - 1)("C合计性质").ToString.Substring(0, 1) >= "A" Then
                mPageTable.Rows(mPageTable.Rows.Count - 1).Delete()
                mPageTable.AcceptChanges()
            End If

            pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ": 11> " & "正" & "在" & "处" & "理" & "其" & "他" & "打" & "印" & "设" & "置" & "........")

            ' 加上标题信息
            Dim strSpLine() As Char = {","c}
            PageNameA = PageName.Split(strSpLine)

            ' Each row height is the rounded font height times its multiplier. For example, a grid
            ' font height of 14 with RowHeightMGrid 1.5 gives 21.
            mFontHeightTitle = Math.Round(FontTitle.GetHeight(g))
            mFontHeightSubTitle = Math.Round(FontSubTitle.GetHeight(g))
            mFontHeightHeader = Math.Round(FontHeader.GetHeight(g))
            mFontHeightGrid = Math.Round(FontGrid.GetHeight(g))
            mFontHeightFooter = Math.Round(FontFooter.GetHeight(g))
            mRowHeightTitle = Math.Round(mFontHeightTitle * RowHeightMTitle)
            mRowHeightSubTitle = Math.Round(mFontHeightSubTitle * RowHeightMSubTitle)
            mRowHeightHeader = Math.Round(mFontHeightHeader * RowHeightMHeader)
            mRowHeightGrid = Math.Round(mFontHeightGrid * RowHeightMGrid)
            mRowHeightFooter = Math.Round(mFontHeightFooter * RowHeightMFooter)

            ' A page image makes the title row at least as tall as the image. When there is no
            ' title text, the title row is exactly the image height.
            If _PageImage IsNot Nothing AndAlso mPageTitle <> "" Then
                mRowHeightTitle = Math.Max(_PageImage.Height, mRowHeightTitle)
            ElseIf _PageImage IsNot Nothing Then
                mRowHeightTitle = _PageImage.Height
            End If

            ' mPaperCols is the number of labels printed across one sheet. A PaperCols of 0 lets
            ' the loop below choose it, and negative values are treated as 1.
            mPaperCols = IIf(PaperCols > 0, PaperCols, 1)
            For intRowCount = 0 To GridPrintFieldA.Length - 1
                ' Each column starts at its natural width, the larger of its header and content
                ' widths.
                GridColumnPrintWidth(intRowCount) = Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount))
            Next intRowCount

            ' 表示每页纸张的宽度
            Do
                With Me.DefaultPageSettings
                    ' The label width is the printable sheet width, taken from PaperSize.Height in
                    ' landscape, minus the gaps between labels, split evenly across the labels.
                    ' For example, width 827, margins 50 each, two labels and a 27 gap give
                    ' (827-100-27)/2 = 350.
                    LabelPrintWidth = Int(((IIf(.Landscape, .PaperSize.Height, .PaperSize.Width) - .Margins.Left - .Margins.Right -
                                    (mPaperCols - 1) * PaperColsSpace) / mPaperCols))
                End With

                intStringWidth = 0
                For intRowCount = 0 To GridPrintFieldA.Length - 1
                    ' A single column is never allowed to be wider than one label.
                    GridColumnPrintWidth(intRowCount) = Math.Min(GridColumnPrintWidth(intRowCount), LabelPrintWidth)
                    intStringWidth = intStringWidth + GridColumnPrintWidth(intRowCount)
                Next intRowCount
                ' The row does not fit, so one fewer label across is tried, which gives each label
                ' more width.
                If intStringWidth > LabelPrintWidth AndAlso mPaperCols > 1 Then
                    mPaperCols = mPaperCols - 1
                ElseIf PaperCols = 0 AndAlso intStringWidth <= Int(((IIf(
                                    Me.DefaultPageSettings.Landscape, Me.DefaultPageSettings.PaperSize.Height, Me.DefaultPageSettings.PaperSize.Width) - Me.DefaultPageSettings.Margins.Left - Me.DefaultPageSettings.Margins.Right -
                                    (mPaperCols - 1 + 1) * PaperColsSpace) / (mPaperCols + 1))) Then
                    mPaperCols = mPaperCols + 1
                Else
                    ' Shrinks each column to its optimization width (or its header width when that
                    ' is larger), and to intMaxColWidth when the header is narrower than that.
                    If intStringWidth > LabelPrintWidth Then
                        ' intTotal keeps the width from before shrinking, so the code can tell
                        ' below whether shrinking changed anything.
                        intTotal = intStringWidth
                        For intRowCount = 0 To GridPrintFieldA.Length - 1
                            intStringWidth = intStringWidth - GridColumnPrintWidth(intRowCount)
                            ' Each column shrinks to the larger of its optimization and header
                            ' widths, and further to intMaxColWidth when its header is narrower
                            ' than that limit.
                            If GridColumnHeaderWidth(intRowCount) < GridColumnOptimizationWidth(intRowCount) Then
                                GridColumnPrintWidth(intRowCount) = Math.Min(GridColumnPrintWidth(intRowCount), GridColumnOptimizationWidth(intRowCount))
                            Else
                                GridColumnPrintWidth(intRowCount) = Math.Min(GridColumnPrintWidth(intRowCount), GridColumnHeaderWidth(intRowCount))
                            End If
                            If GridColumnHeaderWidth(intRowCount) < intMaxColWidth Then
                                GridColumnPrintWidth(intRowCount) = Math.Min(GridColumnPrintWidth(intRowCount), intMaxColWidth)
                            End If
                            intStringWidth = intStringWidth + GridColumnPrintWidth(intRowCount)
                        Next intRowCount
                        If intStringWidth <= LabelPrintWidth Then
                            If LabelPrintWidth > intStringWidth Then
                                ' The spare width is handed back to the shrunk columns in
                                ' proportion to how far each sits below its natural width. For
                                ' example, 30 spare pixels across shortfalls of 40 and 20 (60 in
                                ' total) give 20 and 10.
                                Do
                                    intLine = 0
                                    intPageTotal = 0
                                    intStringWidth = 0
                                    For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                                                Step 1
                                        If GridColumnPrintWidth(intRowCount) < Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)) Then
                                            intPageTotal = intPageTotal _
                                                        + Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)) - GridColumnPrintWidth(intRowCount)
                                        End If
                                        intStringWidth = intStringWidth + GridColumnPrintWidth(intRowCount)
                                    Next intRowCount
                                    For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                                                Step 1
                                        If GridColumnPrintWidth(intRowCount) < Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)) Then
                                            ' Each share is truncated and never lets a column lose
                                            ' width.
                                            GridColumnPrintWidth(intRowCount) = _
                                                        Math.Max(Int((Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)) - GridColumnPrintWidth(intRowCount)) * (LabelPrintWidth - intStringWidth) / intPageTotal) + GridColumnPrintWidth(intRowCount), GridColumnPrintWidth(intRowCount))
                                            ' A column that would grow past its natural width is
                                            ' held at that width, and the pass starts again with
                                            ' the shortfall and spare width worked out afresh.
                                            If GridColumnPrintWidth(intRowCount) > Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)) Then
                                                GridColumnPrintWidth(intRowCount) = Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount))
                                                Exit For
                                            End If
                                        End If
                                        ' intLine adds up the widths already settled in this pass.
                                        ' After a full pass it is the row width used for the final
                                        ' adjustment of the first column.
                                        intLine = intLine + GridColumnPrintWidth(intRowCount)
                                    Next intRowCount
                                    If intRowCount > GridPrintFieldA.Length - 1 Then
                                        Exit Do
                                    End If
                                Loop
                                ' 调整第一列的宽度
                                GridColumnPrintWidth(0) = Math.Max((GridColumnPrintWidth(0) + LabelPrintWidth - intLine), GridColumnPrintWidth(0))
                            End If
                            Exit Do
                        End If
                        ' Shrinking changed nothing and the row still does not fit, so the
                        ' optimization widths themselves must be tightened.
                        If intStringWidth = intTotal Then
                            If mPaperCols = 1 Then
                                intLine = -1
                                intPageTotal = 0
                                For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                                            Step 1
                                    ' The column chosen is the one whose optimization width
                                    ' exceeds its header width by the most, and by at least one
                                    ' character. It loses one character of width, and the outer
                                    ' loop measures again.
                                    If GridColumnOptimizationWidth(intRowCount) >= GridColumnHeaderWidth(intRowCount) + intOneCharWidth _
                                                AndAlso GridColumnOptimizationWidth(intRowCount) - GridColumnHeaderWidth(intRowCount) > intPageTotal Then
                                        intPageTotal = GridColumnOptimizationWidth(intRowCount) - GridColumnHeaderWidth(intRowCount)
                                        intLine = intRowCount
                                    End If
                                Next intRowCount
                                ' Nothing is left to shrink, so natural widths capped at
                                ' intMaxColWidth are used. The row may then span several page
                                ' slices.
                                If intLine = -1 Then
                                    For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                                                Step 1
                                        GridColumnPrintWidth(intRowCount) = Math.Min(Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)), intMaxColWidth)
                                    Next intRowCount
                                    Exit Do
                                Else
                                    GridColumnOptimizationWidth(intLine) = GridColumnOptimizationWidth(intLine) - intOneCharWidth
                                End If
                            Else
                                ' With several labels across, nothing is tightened. Natural widths
                                ' capped at intMaxColWidth are used, so the row may need several
                                ' horizontal page slices.
                                For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                                            Step 1
                                    GridColumnPrintWidth(intRowCount) = _
                                                Math.Min(Math.Max(GridColumnHeaderWidth(intRowCount), GridColumnContentWidth(intRowCount)), intMaxColWidth)
                                Next intRowCount
                                Exit Do
                            End If
                        End If
                    Else
                        Exit Do
                    End If
                End If
            Loop

            ' Columns are packed greedily into slices of one label's width. intLine records the
            ' last column of the first slice. For example, widths 300, 300 and 300 in a 700 label
            ' give 2 slices, with intLine = 1.
            PageNumberPagination = 1
            intStringWidth = 0 : intLine = 0
            For intRowCount = 0 To GridPrintFieldA.Length - 1 _
                Step 1
                If intStringWidth + GridColumnPrintWidth(intRowCount) > LabelPrintWidth Then
                    PageNumberPagination = PageNumberPagination + 1
                    intStringWidth = GridColumnPrintWidth(intRowCount)
                Else
                    intStringWidth = intStringWidth + GridColumnPrintWidth(intRowCount)
                    If PageNumberPagination = 1 Then
                        intLine = intRowCount
                    End If
                End If
            Next intRowCount

            ' Zoom-in stretches the first slice's columns in proportion to their widths until they
            ' fill the label. For example, 200 and 300 in a 600 label become 240 and 360, and the
            ' first column takes any rounding remainder.
            If PaperIsZoomIn Then
                intStringWidth = 0
                For intRowCount = 0 To intLine _
                            Step 1
                    intStringWidth = intStringWidth + GridColumnPrintWidth(intRowCount)
                Next intRowCount
                If LabelPrintWidth > intStringWidth Then
                    intTotal = 0
                    For intRowCount = 0 To intLine _
                                Step 1
                        GridColumnPrintWidth(intRowCount) = _
                                    Math.Max(Int(GridColumnPrintWidth(intRowCount) * LabelPrintWidth / intStringWidth), GridColumnPrintWidth(intRowCount))
                        intTotal = intTotal + GridColumnPrintWidth(intRowCount)
                    Next intRowCount
                    GridColumnPrintWidth(0) = Math.Max((GridColumnPrintWidth(0) + LabelPrintWidth - intTotal), GridColumnPrintWidth(0))
                End If
            End If

            PageHeaderRowHeight = 0
            If Len(mPageHeader) > 0 Then
                PageHeaderA = KHFormatString(g, FontHeader, RowHeightMHeader, mPageHeader, LabelPrintWidth)
                intLine = -1
                ' KHFormatString returns one entry per laid-out piece. A line's height is counted
                ' only when the PageNumber column changes from the previous entry, so pieces on
                ' the same line add their height only once.
                For intRowCount = 0 To PageHeaderA.GetLength(0) - 1
                    If Val(PageHeaderA(intRowCount, PrintColPageLine.PageNumber)) <> intLine Then
                        PageHeaderRowHeight = Math.Round(PageHeaderRowHeight + Val(PageHeaderA(intRowCount, PrintColPageLine.Height)))
                        intLine = Math.Round(Val(PageHeaderA(intRowCount, PrintColPageLine.PageNumber)))
                    End If
                Next intRowCount
            End If
            PageFooterRowHeight = 0
            If Len(mPageFooter) > 0 Then
                PageFooterA = KHFormatString(g, FontFooter, RowHeightMFooter, mPageFooter, LabelPrintWidth)
                intLine = -1
                For intRowCount = 0 To PageFooterA.GetLength(0) - 1
                    If Val(PageFooterA(intRowCount, PrintColPageLine.PageNumber)) <> intLine Then
                        PageFooterRowHeight = Math.Round(PageFooterRowHeight + Val(PageFooterA(intRowCount, PrintColPageLine.Height)))
                        intLine = Math.Round(Val(PageFooterA(intRowCount, PrintColPageLine.PageNumber)))
                    End If
                Next intRowCount

                ' When the last footer entry reports a page-number width, an extra line of 0.8
                ' footer rows is reserved for the page number. For example, a footer row of 20
                ' adds 16.
                If PageIsNumber AndAlso Val(PageFooterA(PageFooterA.GetLength(0) - 1, PrintColPageLine.WidthNumber)) > 0 Then
                    PageFooterRowHeight = Math.Round(PageFooterRowHeight + Int(mRowHeightFooter * 0.8))
                ElseIf PageIsNumber Then
                    ' Otherwise the page-number text, in a font at 0.8 size, is measured as if
                    ' placed after the last footer piece. A line is added only when that would run
                    ' past the label. The "之x" part is included only when a row spans two or more
                    ' slices.
                    If KHStringPrintWidth(g, New Font(FontFooter.Name, CSng(FontFooter.Size * 0.8)), "第xxx页" &
                                IIf(PageNumberPagination < 2, "", "之x") & "/共xxx页") _
                                + Val(PageFooterA(PageFooterA.GetLength(0) - 1, PrintColPageLine.BeginX)) + Val(PageFooterA(PageFooterA.GetLength(0) - 1, PrintColPageLine.Width)) > LabelPrintWidth Then
                        PageFooterRowHeight = Math.Round(PageFooterRowHeight + Int(mRowHeightFooter * 0.8))
                    End If
                End If
            ElseIf PageIsNumber Then
                PageFooterRowHeight = Math.Round(PageFooterRowHeight + Int(mRowHeightFooter * 0.8))
            End If

            ' 表示拆分的行数
            mPaperRows = IIf(PaperRows > 0, PaperRows, 1)
            Do
                With Me.DefaultPageSettings
                    ' Label height is worked out the same way as label width, using the other
                    ' paper dimension and the vertical gaps between labels.
                    LabelPrintHeight = Int(((IIf(.Landscape, .PaperSize.Width, .PaperSize.Height) - .Margins.Top - .Margins.Bottom -
                                        (mPaperRows - 1) * PaperRowsSpace) / mPaperRows))
                End With

                intStringWidth = LabelPrintHeight
                ' Everything else printed on a label is subtracted here, and the height that
                ' remains decides how many grid rows fit. The subtitle row is also reserved when
                ' pagination fields are set.
                If _PageImage IsNot Nothing OrElse Len(mPageTitle) > 0 Then
                    intStringWidth = Math.Round(intStringWidth - mRowHeightTitle - RowSpaceTitle)
                End If
                If Len(mPageSubTitle) > 0 OrElse Len(mGridPaginationFields) > 0 Then
                    intStringWidth = Math.Round(intStringWidth - mRowHeightSubTitle - RowSpaceSubTitle)
                End If
                If PageHeaderRowHeight > 0 Then
                    intStringWidth = Math.Round(intStringWidth - PageHeaderRowHeight - RowSpaceHeader)
                End If
                If Len(mGridChineseField) > 0 Then
                    ' Two tenths of a grid row are kept back when the summed field is printed as a
                    ' total.
                    intStringWidth = Math.Round(intStringWidth - Int(mRowHeightGrid * 0.2))
                End If
                intStringWidth = Math.Round(intStringWidth - RowSpaceGrid)
                If PageFooterRowHeight > 0 Then
                    intStringWidth = intStringWidth - PageFooterRowHeight
                End If
                ' For example, 500 pixels left with 20-pixel grid rows give 25 rows, or 24 when
                ' grouped headers take an extra row.
                GridPrintRows = Int(intStringWidth / mRowHeightGrid) - IIf(IsPrintFieldGroup, 1, 0)
                ' Fewer than 3 rows per label makes the loop reduce the number of labels down the
                ' sheet, until only one remains.
                If GridPrintRows >= 3 OrElse mPaperRows <= 1 Then
                    Exit Do
                End If

                mPaperRows = mPaperRows - 1
            Loop
            ' An empty table is still allowed on a page this short. It only receives blank rows
            ' below.
            If GridPrintRows < 3 AndAlso mPageTable.Rows.Count > 0 Then
                pdlg.Cursor = Cursors.Default
                MessageBox.Show("由于设置纸张高度太小，不够高度打印表格内容:", "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ": 12> " & "正" & "在" & "设" & "置" & "打" & "印" & "输" & "出" & "顺" & "序" & "........")

            ' 将缩位项删除
            mPageTable = KHTableCopy(mPageTable, Nothing, Nothing, "B排序项目,C合计性质", Nothing, Nothing)

            pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ":13> " & "正" & "在" & "将" & "宽" & "列" & "折" & "行" & "处" & "理" & "......")
            ' For the source row being folded, intFoldRowA(n) holds the table index of its n-th
            ' continuation row. Index 0 is not used, and the list is reset through
            ' intPageNumberRow for each source row.
            Dim intFoldRowA() As Integer
            ReDim intFoldRowA(10000)

            Dim fontGridCell As Font = FontGrid
            Dim bGridIsFillblank As Boolean = GridIsFillblank
            Dim bGridIsSumTotal As Object = GridIsSumTotal

            blnIsFold = False
            With mPageTable
                intLine = .Rows.Count - 1
                For intRowCount = 0 To intLine
                    ' Only detail and statistics rows are folded. Rows added as subtotals, page
                    ' totals or fillers are never split.
                    If .Rows(intRowCount)("C合计性质") = "0明细项" _
                        OrElse .Rows(intRowCount)("C合计性质") = "1统计项" Then
                        ' 检查是否需要折行
                        intPageNumberRow = 0
                        For intColCount = 0 To GridPrintFieldA.Length - 1
                            ' Only columns whose content width can exceed the print width are
                            ' measured cell by cell.
                            If GridColumnContentWidth(intColCount) > GridColumnPrintWidth(intColCount) Then

                                strb = .Rows(intRowCount)(GridPrintFieldA(intColCount)).ToString

                                If KHStringPrintWidth(g, fontGridCell, strb) _
                                                > GridColumnPrintWidth(intColCount) Then ' 表示需要折行
                                    i = 0
                                    Do While Len(strb) > 0
                                        ' 计算字符占据的宽度
                                        intCount = Len(KHStringPrintWidth(g, fontGridCell, strb, GridColumnPrintWidth(intColCount)))
                                        intStringWidth = KHStringPrintWidth(g, fontGridCell, strb.Substring(0, intCount))
                                        ' The first piece is not written anywhere, so the original
                                        ' row's cell keeps its full text. Pieces from the second
                                        ' onward go into continuation rows.
                                        If i > 0 Then
                                            ' 加栏位记录到mPageTable中
                                            If i > intPageNumberRow Then
                                                dr = .NewRow
                                                ' A continuation row shares its source row's sort
                                                ' key and pagination values, so it stays in the same
                                                ' group and next to its source row.
                                                dr("B排序项目") = .Rows(intRowCount).Item("B排序项目")

                                                dr("C合计性质") = "2折行项"

                                                If Len(mGridPaginationFields) > 0 Then
                                                    For intTotal = 0 To GridPaginationFieldA.Length - 1
                                                        dr(GridPaginationFieldA(intTotal)) = .Rows(intRowCount).Item(GridPaginationFieldA(intTotal))
                                                    Next intTotal
                                                End If
                                                .Rows.Add(dr)

                                                intPageNumberRow = intPageNumberRow + 1
                                                intFoldRowA(intPageNumberRow) = .Rows.Count - 1
                                                blnIsFold = True
                                            End If
                                            .Rows(intFoldRowA(i)).Item(GridPrintFieldA(intColCount)) = strb.Substring(0, intCount)
                                        End If
                                        i = i + 1
                                        strb = strb.Substring(intCount)
                                    Loop
                                End If
                            End If
                        Next intColCount
                    End If
                Next intRowCount
            End With
            If blnIsFold Then
                mPageTable = KHTableCopy(mPageTable, Nothing, Nothing, "B排序项目,C合计性质", Nothing, Nothing)
            End If

            pdlg.Text = KhShowDebugString(_ReportName & "--" & "打" & "印" & "预" & "览", _ReportName & "--" & "打" & "印" & "预" & "览" & ":14> " & "正" & "在" & "计" & "算" & "打" & "印" & "分" & "页" & "......")
            If mPageTable.Rows.Count > 0 Then
                With mPageTable
                    ' Page totals are reserved only when total fields exist and GridIsPageTotal is
                    ' set.
                    If Len(mGridTotalFields) > 0 AndAlso Me.GridIsPageTotal Then
                        blnFinishSumTotalField = True
                    Else
                        blnFinishSumTotalField = False
                    End If
                    intLine = .Rows.Count - 1
                    If Len(mGridTotalFields) > 0 Then
                        intTotal = GridTotalFieldNumberA.Length - 1
                    Else
                        intTotal = -1
                    End If

                    PageNumberTotal = 0
                    intRowCount = 0
                    Do While intRowCount <= intLine
                        ' The first six characters of the key identify the page group. A group
                        ' always starts a new page, and a group longer than one page continues on
                        ' further pages.
                        strc = .Rows(intRowCount).Item("B排序项目").ToString.Substring(0, 6)

                        For i = 0 To intTotal
                            GridTotalFieldNumberA(i) = 0
                        Next i
                        PageNumberTotal = PageNumberTotal + 1
                        intCharWidth = 0 : intPageNumberRow = 0
                        Do While intRowCount <= intLine AndAlso .Rows(intRowCount).Item("B排序项目").ToString.Substring(0, 6) = strc
                            intCharWidth = intCharWidth + 1
                            If .Rows(intRowCount).Item("C合计性质").ToString.StartsWith("Y") AndAlso bGridIsFillblank <> Nothing Then
                                ' "Y" rows are given a position above 9000000 so that they sort
                                ' after every other row on their page.
                                .Rows(intRowCount).Item("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(9000000 + intCharWidth) ' 将第二个数值设为大于999999
                            Else
                                .Rows(intRowCount).Item("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(1000000 + intCharWidth)
                            End If
                            ' Only detail and statistics rows count toward the page total.
                            If .Rows(intRowCount).Item("C合计性质") = "0明细项" OrElse .Rows(intRowCount).Item("C合计性质") = "1统计项" Then
                                ' 合计项
                                For i = 0 To intTotal
                                    GridTotalFieldNumberA(i) = GridTotalFieldNumberA(i) + Val(.Rows(intRowCount).Item(GridTotalFieldA(i)).ToString)
                                Next i
                                intPageNumberRow = intPageNumberRow + 1
                            End If
                            ' The page holds GridPrintRows-1 rows. One more is kept free for the
                            ' page-total row once the page has detail rows. On the first page,
                            ' that row is skipped only when the grand total is wanted and this is
                            ' the table's last row.
                            intStringWidth = GridPrintRows - 1
                            If blnFinishSumTotalField AndAlso intPageNumberRow > 0 Then
                                If PageNumberTotal = 1 Then
                                    If Not bGridIsSumTotal OrElse intRowCount < intLine Then
                                        intStringWidth = intStringWidth - 1
                                    End If
                                Else
                                    intStringWidth = intStringWidth - 1
                                End If
                            End If
                            intRowCount = intRowCount + 1
                            If intCharWidth >= intStringWidth Then ' 一页的最大数
                                Exit Do
                            End If
                        Loop
                        ' A reduced capacity shows that a page-total row was reserved for this
                        ' page, so that row is appended here with the totals gathered for the
                        ' page.
                        If intStringWidth < GridPrintRows - 1 Then
                            ' 加上合计行项
                            dr = .NewRow
                            If Len(GridTotalFieldName) > 0 Then
                                dr(GridTotalFieldName) = "页计"
                            End If
                            dr("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(1000000 + 1 + (IIf(bGridIsSumTotal, intCharWidth, intCharWidth + 1)))
                            dr("C合计性质") = "X页计项"
                            For i = 0 To intTotal
                                dr(GridTotalFieldA(i)) = GridTotalFieldNumberA(i)
                            Next i
                            .Rows.Add(dr)
                        End If
                        ' Blank rows fill the page from the next free position up to its capacity.
                        ' For example, 18 rows placed with a capacity of 24 add 6 blanks keyed
                        ' 1000020 to 1000025.
                        For i = intCharWidth + 1 To intStringWidth
                            dr = .NewRow
                            dr("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(1000000 + i + 1)
                            dr("C合计性质") = "Z空行项"
                            .Rows.Add(dr)
                        Next i
                    Loop
                    .AcceptChanges()
                End With

                intPageTotal = _PageTable.Rows.Count

                mPageTable = KHTableCopy(mPageTable, Nothing, Nothing, "B排序项目,C合计性质", Nothing, Nothing)
            Else
                ' An empty table still prints one page made of GridPrintRows-1 blank rows.
                PageNumberTotal = 1
                With mPageTable
                    For intRowCount = 0 To GridPrintRows - 2
                        dr = .NewRow
                        dr("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(1000000 + intRowCount + 1)
                        dr("C合计性质") = "Z空行项"
                        .Rows.Add(dr)
                    Next intRowCount
                    .AcceptChanges()
                End With
            End If

            ' 如果有汇总要把空行去掉
            If Len(mGridChineseField) > 0 Then
                With mPageTable
                    If .Rows.Count > 0 Then
                        intRowCount = 0
                        For intColCount = 0 To GridPrintRows - 1
                            intLine = .Rows.Count - 1 - intColCount
                            If intLine >= 0 AndAlso .Rows(intLine)("C合计性质") = "Z空行项" Then
                                .Rows(intLine).Delete()
                                intRowCount = 1
                                Exit For
                            End If
                        Next intColCount
                        If intRowCount = 0 Then ' 新加一页
                            PageNumberTotal = PageNumberTotal + 1
                            For intRowCount = 0 To GridPrintRows - 3
                                dr = .NewRow
                                dr("B排序项目") = CStr(100000 + PageNumberTotal) & "/" & CStr(1000000 + intRowCount + 1)
                                dr("C合计性质") = "Z空行项"
                                .Rows.Add(dr)
                            Next intRowCount
                        End If
                        .AcceptChanges()
                    End If
                End With
            End If

            pdlg.Cursor = Cursors.Default

            Return True
        Catch ex As System.Exception
            pdlg.Cursor = Cursors.Default
            MessageBox.Show("打印分页初始化发生错误,错误信息:" & ex.Message & vbLf & ex.StackTrace, "打印", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            g.Dispose()
        End Try
    End Function

End Class
