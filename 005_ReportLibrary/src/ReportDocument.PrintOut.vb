' Draws one sheet of paper split into mPaperRows by mPaperCols label cells. Each cell gets one
' page of a tabular report, or one horizontal slice of a page whose columns are wider than a
' label. PrintOut walks the cells from PageNumberPaginationBegain. For each cell it draws the
' title, subtitle, header block, column titles, data rows from mPageTable, an optional
' uppercase-total row, the footer block, borders and the page number. It then moves the shared
' cursor fields PageNumberCurrent, PageNumberPaginationCurrent, GridColCurrent and GridRowCurrent
' on, so each call resumes where the previous one stopped.
Imports System
Imports System.Data
Imports System.Math
Imports System.Drawing

Imports System.Drawing.Design
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


Imports KHPublicLibrary.PublicString
Imports KHPublicLibrary.PublicApi
Imports KHPublicLibrary.PublicGdi

Imports KHDataLibrary.DataPublicFun

Imports System.Windows.Forms

Imports Microsoft.VisualBasic.Compatibility.Data
Imports System.ComponentModel.Design

Partial Public Class ReportDocument
    Inherits PrintDocument

#Region "打印输出"
    ''' <summary>
    ''' Fills the cells of one sheet on g. Returns True when this sheet's last cell was used and
    ''' rows or column slices remain, or when a further page name starts; otherwise False. Because
    ''' the cursor fields are read at the start and written at the end of every cell, calls must run
    ''' in order, one per sheet.
    ''' </summary>
    Private Function PrintOut(ByVal g As Graphics) As Boolean
        Dim rectfText As RectangleF
        Dim rectfTextPrint As RectangleF

        Dim strFormatCtl As New StringFormat()

        Dim SharpPenHeaderLine As Pen           '分页标头下边线
        Dim SharpPenFooterLine As Pen           '分页标尾下边线
        Dim SharpPenGridBorderLine As Pen       '分页表格边框框边线
        Dim SharpPenGridLine As Pen         '分页表格边框内边线
        Dim SharpPenGridNoLine As Pen       '分页表格内边线
        Dim SharpPenMargin As Pen           '分页边界线
        Dim SharpPenPaperLine As Pen        '纸张分隔线

        Dim rcText As Rectangle
        Dim rcTextPrint As Rectangle
        Dim fontTitle As System.Drawing.Font           '标题字体
        Dim fontSubTitle As System.Drawing.Font        '副标题字体
        Dim fontFooter As System.Drawing.Font          '页脚字体

        ' One slot per grid column, holding the last value printed in a column that suppresses
        ' repeated values. It is local, so it starts fresh on every call and is shared only by the
        ' cells of one sheet.
        Dim GridColumnIsNoRowLineValue() As String     '不加重复行线的字段值

        Dim SharpPenPageFooter As Pen           '分页输出的标尾下边线
        Dim fontPageFooter As Font              '标尾字体
        Dim intPageFooterTopMargin As Integer       '标尾顶边距
        Dim intPageFooterLeftMargin As Integer      '标尾左边距
        Dim intPageFooterRightMargin As Integer     '标尾右边距

        Dim i As Integer = 0, j As Integer = 0
        Dim iPageHeader As Integer = 0  '当前行在页标头的行数

        Dim intLeft As Integer = 0  '栏左位置
        Dim intTop As Integer = 0   '行上位置 
        Dim intWidth As Integer = 0
        Dim intHeight As Integer = 0
        Dim intRowHeight As Integer = 0
        Dim intRowLeft As Integer = 0   '行左位置
        Dim intRowTop As Integer = 0    '标尾行上位置
        Dim intRowWidth As Integer = 0

        Dim iGroupBeginGridColumn As Integer
        Dim intColCurrent As Integer = 0
        Dim intImageWidth As Integer = 0    '分页标头左边图片占用的宽度
        Dim intGridColumn As Integer = 0
        Dim intGridRow As Integer = 0
        Dim iGridRow As Integer = 0

        Dim strTemp As String
        Dim rsTemp As DataTable
        Dim iTemp As Integer = 0
        Dim intTemp As Integer = 0

        Dim strPageTitle As String = ""
        Dim strGridGroup As String = "" '表格行组的内容
        Dim strGridGroupValue As String  '不加重复行线栏的当前值
        Dim iGroupEndGridColumn As Integer = 0
        Dim iLabelPrintWidthGroupBegain As Integer = 0
        Dim iLabelPrintWidthGroupEnd As Integer = 0

        Dim iBegainGridColumnTemp As Integer = 0  '分行组开始列
        Dim iEndtGridColumnTemp As Integer = 0    '分行组结束列
        Dim iGridRowsPrinted As Integer = 0       '本栏输出的表格行数

        '分页表格行前列
        Dim iGridRowPageLeftStart As Integer = 0
        ' Only the last cell processed decides this flag; earlier cells overwrite each other's
        ' value.
        Dim bHasMorePages As Boolean = False

        ' The column titles use the grid font in bold. The uppercase-total row uses the bold grid
        ' font at 1.2 times its size, for example 10 pt becomes 12 pt. The page number uses the
        ' footer font at 0.8 times its size.
        fontSubTitle = New System.Drawing.Font(Me.FontGrid.Name, Me.FontGrid.Size, FontStyle.Bold, Me.FontGrid.Unit)        '副标题字体
        fontTitle = New System.Drawing.Font(Me.FontGrid.Name, Me.FontGrid.Size * 1.2, FontStyle.Bold, Me.FontGrid.Unit)      '标题字体
        fontFooter = New System.Drawing.Font(Me.FontFooter.Name, CType(Me.FontFooter.Size * 0.8, Single))

        Dim bGridIsFillblank As Boolean = Me.GridIsFillblank
        Dim bGridIsSumTotal As Boolean = Me.GridIsSumTotal

        ' 创建画矩形所使用的钢笔。  
        SharpPenHeaderLine = New Pen(Color.Black, Me.PaperHeaderLineWidth)
        SharpPenFooterLine = New Pen(Color.Black, Me.PaperFooterLineWidth)
        SharpPenGridBorderLine = New Pen(Color.Black, Me.PaperGridBorderLineWidth)
        SharpPenGridLine = New Pen(Color.Black, Me.PaperGridLineWidth)
        SharpPenGridNoLine = New Pen(Color.White, Me.PaperGridLineWidth)
        SharpPenMargin = New Pen(Color.Red, 1)
        SharpPenPaperLine = New Pen(Color.DarkGray, 1)

        '取消所有栏打印不加重复行线的字段值 
        ReDim GridColumnIsNoRowLineValue(Me.GridColumnIsFormat.Length - 1)
        ' A width of zero or less does not skip these lines. They are still drawn, but in white,
        ' so they don't show on white paper.
        If Me.PaperGridBorderLineWidth <= 0 Then SharpPenGridBorderLine.Color = Color.White
        If Me.PaperGridLineWidth <= 0 Then SharpPenGridLine.Color = Color.White
        If Me.PaperHeaderLineWidth <= 0 Then SharpPenHeaderLine.Color = Color.White
        If Me.PaperFooterLineWidth <= 0 Then SharpPenFooterLine.Color = Color.White
        For j = 0 To GridColumnIsNoRowLineValue.Length - 1
            ' Every slot starts with a control character as a sentinel, so the first value met in
            ' each column compares as different and is printed.
            GridColumnIsNoRowLineValue(j) = ChrW(24)    'A UNICODE character to the left of the zero point in the Unicode character set, Lets assume that its starting non-digits  
        Next
        '页脚输出的处理方式 
        If Me.PageFooterString Is Nothing = False Then
            intPageFooterTopMargin = Me.DefaultPageSettings.Margins.Bottom
            intPageFooterLeftMargin = Me.DefaultPageSettings.Margins.Left
            intPageFooterRightMargin = Me.DefaultPageSettings.Margins.Right
            SharpPenPageFooter = New Pen(Color.Black)
            If Me.PageFooterFont Is Nothing = False Then
                fontPageFooter = Me.PageFooterFont
                g.DrawLine(SharpPenPageFooter, New Point(intPageFooterLeftMargin, Me.LabelPrintHeight + Me.DefaultPageSettings.Margins.Top), New Point(Me.LabelPrintWidth + intPageFooterLeftMargin, Me.LabelPrintHeight + Me.DefaultPageSettings.Margins.Top))
                intWidth = KHPublicLibrary.PublicString.KHStringPrintWidth(g, Me.PageFooterFont, Me.PageFooterString)
                ' intHeight is reused here as the left offset that centres the text. With
                ' LabelPrintWidth 600 and a text width of 200 it is (600-200)/2 = 200. Both
                ' intWidth and intHeight are overwritten again inside the cell loop.
                intHeight = CType((Me.LabelPrintWidth - intWidth) / 2, Integer)

                g.DrawString(Me.PageFooterString, Me.PageFooterFont, Brushes.Black, intPageFooterLeftMargin + intHeight, Me.LabelPrintHeight + Me.DefaultPageSettings.Margins.Top + 6)
            End If
        End If
        Try
            '***************************************************************************** 
            '输出横向分页线 
            For i = 1 To Me.mPaperCols - 1
                ' Each line sits in the middle of the gap between two label columns. With left 50,
                ' width 300 and space 20, for i = 1 the line is at 50+320-10 = 360, midway between
                ' the first label's right edge at 350 and the second label's left edge at 370.
                intLeft = Me.MarginBoundsLeft + i * (Me.LabelPrintWidth + Me.PaperColsSpace) - CType(Me.PaperColsSpace / 2, Integer)
                g.DrawLine(SharpPenPaperLine, intLeft, Me.MarginBoundsTop, intLeft, Me.MarginBoundsBottom)
            Next
            '输出纵向分页线 
            For i = 1 To Me.mPaperRows - 1
                ' Same rule as the lines between columns: the line sits at the middle of the gap
                ' between label rows.
                intTop = Me.MarginBoundsTop + i * (Me.LabelPrintHeight + Me.PaperRowsSpace) - CType(Me.PaperRowsSpace / 2, Integer)
                g.DrawLine(SharpPenPaperLine, Me.MarginBoundsLeft, intTop, Me.MarginBoundsRight, intTop)
            Next
            ' Starts at PageNumberPaginationBegain, so a sheet left partly filled by the previous
            ' call is completed before a new sheet begins. Cells are numbered row by row.
            For i = Me.PageNumberPaginationBegain To (Me.mPaperRows * Me.mPaperCols - 1)
                ' The cell's column is i Mod mPaperCols and its row is Int(i / mPaperCols). With 2
                ' columns, i = 3 gives column 1, row 1.
                intLeft = Me.MarginBoundsLeft + (i Mod Me.mPaperCols) * (Me.LabelPrintWidth + Me.PaperColsSpace)
                intTop = Me.MarginBoundsTop + Int(i / Me.mPaperCols) * (Me.LabelPrintHeight + Me.PaperRowsSpace)
                intWidth = Me.LabelPrintWidth
                ' intHeight holds the cell's bottom edge here. The page number later takes its
                ' position from it.
                intHeight = intTop + Me.LabelPrintHeight
                '设置分页标题 
                If Len(Me.PageName) > 0 AndAlso Len(Me.mPageTitle) > 0 Then
                    strPageTitle = Me.mPageTitle & "(" & Me.PageNameA(Me.PageNameCurrent) & ")"
                Else
                    strPageTitle = Me.mPageTitle
                End If
                intTemp = KHStringPrintWidth(g, Me.FontTitle, strPageTitle)
                intImageWidth = 0 '分页标头左边去掉图片的宽度
                If Me._PageImage Is Nothing = False Then
                    If Me.GridColCurrent = 0 Then
                        ' The image's x position depends only on the margins, the label width, the
                        ' title width and the image width, not on which cell is drawn. The title
                        ' that follows is pushed 30 units right to make room for it.
                        iTemp = CType(Me.MarginBoundsLeft + (Me.LabelPrintWidth - 15 - intTemp - Me.MarginBoundsLeft - Me.DefaultPageSettings.Margins.Right - Me._PageImage.Width) / 2, Integer)
                        g.DrawImage(Me._PageImage, iTemp, intTop)
                        intImageWidth = 30
                    End If
                End If
                ' The title is drawn only on the first column slice (GridColCurrent = 0). The
                ' vertical space is still reserved on every slice, so the grid starts at the same
                ' height on all slices of a page.
                If Len(strPageTitle) > 0 Then
                    If Me.GridColCurrent = 0 Then
                        rectfText = New RectangleF(intLeft + intImageWidth + CType((intWidth - intTemp) / 2, Integer), intTop + CType((Me.mRowHeightTitle - Me.mFontHeightTitle) / 2, Integer), intTemp, Me.mFontHeightTitle)
                        rectfTextPrint = rectfText
                        strFormatCtl.Alignment = StringAlignment.Center '设置靠中对齐 
                        g.DrawString(strPageTitle, Me.FontTitle, Brushes.Black, rectfTextPrint, strFormatCtl) '标题
                    End If
                    intTop = CType((intTop + Me.mRowHeightTitle + Me.RowSpaceTitle), Integer)
                End If
                Dim iControl As Integer = 1
                If Len(Me.mPageSubTitle) > 0 OrElse Len(Me.mGridPaginationFields) > 0 Then '设置副标题及分页处理 
                    ' GridRowCurrent still holds the last row of the previous page here, so
                    ' GridRowCurrent + 1 is the first row of the page about to print. The scan
                    ' walks back from that row to the nearest detail or statistic row, skipping
                    ' rows such as wrap lines, and joins that row's pagination fields into the
                    ' group text.
                    If Len(Me.mGridPaginationFields) > 0 AndAlso Me.GridRowCurrent + 1 <= Me.mPageTable.Rows.Count - 1 Then
                        For j = GridRowCurrent + 1 To 0 Step -1
                            If Me.mPageTable.Rows(j)("C合计性质") = "0明细项" OrElse Me.mPageTable.Rows(j)("C合计性质") = "1统计项" Then
                                strGridGroup = JoinFieldValue(Me.mPageTable.Rows(j), Me.GridPaginationFieldA, Me.GridPaginationFieldPosA, Me.GridPaginationFieldLenA, Me.GridPaginationFieldNameA, Me.mGridSelectStyle)
                                Exit For
                            End If
                        Next j
                        ' Combines the subtitle and group text. Both present gives
                        ' Subtitle[group], only one present gives that one alone. If no following
                        ' row exists, only the subtitle is used.
                        If Len(strGridGroup) > 0 Then
                            If Len(Me.mPageSubTitle) = 0 Then
                                strGridGroup = strGridGroup
                            Else
                                strGridGroup = Me.mPageSubTitle & "[" & strGridGroup & "]"
                            End If
                        Else
                            strGridGroup = Me.mPageSubTitle
                        End If
                    Else
                        strGridGroup = Me.mPageSubTitle
                    End If

                    If Me.GridColCurrent = 0 Then
                        rectfText = New RectangleF(intLeft + intImageWidth, intTop + CType((Me.mRowHeightSubTitle - Me.mFontHeightSubTitle) / 2, Integer), intWidth, Me.mFontHeightSubTitle)
                        rectfTextPrint = rectfText
                        strFormatCtl.Alignment = StringAlignment.Center '设置靠中对齐  
                        g.DrawString(strGridGroup, Me.FontSubTitle, Brushes.Black, rectfTextPrint, strFormatCtl) '标题
                    End If
                    intTop = CType((intTop + Me.mRowHeightSubTitle + Me.RowSpaceSubTitle), Integer)
                End If
                '打印页面标头 
                If Len(Me.mPageHeader) > 0 Then
                    ' Header entries are processed in array order. -1 forces the first entry to
                    ' open a new row.
                    iPageHeader = -1
                    For intRowHeight = 0 To Me.PageHeaderA.GetLength(0) - 1
                        ' Columns of PageHeaderA as the code reads them: 0 is the text, 1 is the
                        ' font text, 2 is the row number, 3 is the row height, 4 is the left
                        ' offset, 5 is the text height, 6 is the width, 7 is the number of rows a
                        ' box spans. intTop moves down by a row's height when the row number
                        ' changes, so intTop is the bottom of the current row.
                        If Val(Me.PageHeaderA(intRowHeight, 2)) <> iPageHeader Then
                            intTop = CType(intTop + Val(Me.PageHeaderA(intRowHeight, 3)), Integer)
                            iPageHeader = CType(Val(Me.PageHeaderA(intRowHeight, 2)), Integer)
                        End If
                        If Me.GridColCurrent = 0 Then
                            ' The text box sits at the left offset. It starts at the top of the
                            ' current row (intTop minus the row height) and is centred vertically
                            ' by half the difference between row height and text height. For
                            ' example, a row height of 30 and a text height of 20 give a 5 unit
                            ' inset.
                            rectfText = New RectangleF(intLeft + Val(Me.PageHeaderA(intRowHeight, 4)), intTop - Val(Me.PageHeaderA(intRowHeight, 3)) + CType((Val(Me.PageHeaderA(intRowHeight, 3)) - Val(Me.PageHeaderA(intRowHeight, 5))) / 2, Integer), Val(Me.PageHeaderA(intRowHeight, 6)), Val(Me.PageHeaderA(intRowHeight, 5)))
                            rectfTextPrint = rectfText
                            strFormatCtl.Alignment = StringAlignment.Near '设置靠左对齐  
                            g.DrawString(Me.PageHeaderA(intRowHeight, 0), KHPublicLibrary.PublicString.KhStringToFont(Me.PageHeaderA(intRowHeight, 1), "宋体,10.5"), Brushes.Black, rectfTextPrint, strFormatCtl) '标题
                            ' 绘制矩形。 
                            If Val(Me.PageHeaderA(intRowHeight, 7)) > 0 Then
                                ' The first entry of a header row starts its box at the label's
                                ' left edge. Later entries in the same row start at their own
                                ' offset.
                                If intRowHeight <> 0 AndAlso Val(Me.PageHeaderA(intRowHeight, 2)) = Val(Me.PageHeaderA(intRowHeight - 1, 2)) Then
                                    intRowLeft = CInt(CSng(Val(Me.PageHeaderA(intRowHeight, 4))))
                                Else
                                    intRowLeft = 0
                                End If
                                '检查标头列是否到了最后 
                                If intRowHeight = Me.PageHeaderA.GetLength(0) - 1 OrElse Val(Me.PageHeaderA(intRowHeight, 2)) <> Val(Me.PageHeaderA(intRowHeight + 1, 2)) Then

                                    intRowWidth = Me.LabelPrintWidth - intRowLeft
                                Else
                                    intRowWidth = CInt(CSng(Val(Me.PageHeaderA(intRowHeight, 6))))
                                End If
                                Me.PageHeaderRowHeight = 0
                                iControl = 0
                                iTemp = intRowHeight
                                intTemp = -1
                                ' Sums the heights of the next column 7 distinct rows, starting
                                ' with this entry's row. For column 7 = 2 with row heights 20 and
                                ' 25 the box is 45 high. The sum stops early at the end of the
                                ' array.
                                Do While iControl < Val(Me.PageHeaderA(intRowHeight, 7))
                                    If Val(Me.PageHeaderA(iTemp, 2)) <> intTemp Then
                                        Me.PageHeaderRowHeight = CType(Me.PageHeaderRowHeight + Val(Me.PageHeaderA(iTemp, 3)), Integer)
                                        intTemp = CType(Val(Me.PageHeaderA(iTemp, 2)), Integer)
                                        iControl += 1
                                    End If
                                    iTemp += 1
                                    If iTemp > Me.PageHeaderA.GetLength(0) - 1 Then Exit Do
                                Loop
                                ' The box starts at the top of the current row, found by
                                ' subtracting its height from intTop, which holds the row's
                                ' bottom.
                                g.DrawRectangle(SharpPenHeaderLine, intLeft + intRowLeft, CSng(intTop - Val(Me.PageHeaderA(intRowHeight, 3))), intRowWidth, Me.PageHeaderRowHeight)
                            End If
                        End If
                    Next intRowHeight
                    intTop = CType(intTop + Me.RowSpaceHeader, Integer)
                End If

                rsTemp = Me.mPageTable
                intRowHeight = intTop
                intRowLeft = intLeft
                strFormatCtl.Alignment = StringAlignment.Center '设置标题靠中对齐  
                '获取一个分页表格的列总数 
                For intTemp = Me.GridColCurrent To Me.GridPrintFieldA.Length - 1
                    If intRowLeft + Me.GridColumnPrintWidth(intTemp) > intLeft + intWidth Then
                        intColCurrent = intTemp - 1
                        Exit For
                    Else
                        intColCurrent = intTemp
                        intRowLeft += Me.GridColumnPrintWidth(intTemp)
                    End If
                Next
                intRowLeft = intLeft
                ' Grouped titles take two header rows: group names on the first row and column
                ' titles on the second. Columns without a group span both rows.
                If Me.IsPrintFieldGroup Then
                    For intTemp = Me.GridColCurrent To intColCurrent
                        ' The contiguous run of columns sharing this group name is found over the
                        ' whole field list, then clipped to the current slice. The same box is
                        ' drawn again for every member column of the group, with identical
                        ' coordinates each time.
                        If Len(Me.GridPrintFieldGroupA(intTemp)) > 0 Then
                            For iTemp = intTemp To 0 Step -1
                                If GridPrintFieldGroupA(iTemp) <> GridPrintFieldGroupA(intTemp) Then
                                    iGroupBeginGridColumn = iTemp + 1
                                    Exit For
                                Else
                                    iGroupBeginGridColumn = iTemp
                                End If
                            Next
                            For iTemp = intTemp To Me.GridPrintFieldA.Length - 1
                                If GridPrintFieldGroupA(iTemp) <> GridPrintFieldGroupA(intTemp) Then
                                    iGroupEndGridColumn = iTemp - 1
                                    Exit For
                                Else
                                    iGroupEndGridColumn = iTemp
                                End If
                            Next
                            iBegainGridColumnTemp = Math.Max(Me.GridColCurrent, iGroupBeginGridColumn)
                            iEndtGridColumnTemp = Math.Min(intColCurrent, iGroupEndGridColumn)

                            ' Offsets are widths summed from GridColCurrent. The box starts after
                            ' the columns before the group and ends after the group's last visible
                            ' column. With widths 100 and 150 before a group that ends on a 200
                            ' column, the box runs from 250 to 450.
                            iLabelPrintWidthGroupBegain = 0
                            For iTemp = Me.GridColCurrent To iBegainGridColumnTemp - 1
                                iLabelPrintWidthGroupBegain += GridColumnPrintWidth(iTemp)
                            Next
                            iLabelPrintWidthGroupEnd = 0
                            For iTemp = Me.GridColCurrent To iEndtGridColumnTemp
                                iLabelPrintWidthGroupEnd += GridColumnPrintWidth(iTemp)
                            Next
                            rcText = New Rectangle(iLabelPrintWidthGroupBegain + intLeft, intRowHeight, iLabelPrintWidthGroupEnd - iLabelPrintWidthGroupBegain, Me.mRowHeightGrid)
                            rcTextPrint = rcText
                            g.DrawRectangle(SharpPenGridLine, rcTextPrint)
                            ' The group name is written only when the group starts inside this
                            ' slice. A group split across slices shows its name only on the slice
                            ' where it starts.
                            If iGroupBeginGridColumn >= Me.GridColCurrent Then
                                rectfText = New RectangleF(iLabelPrintWidthGroupBegain + intLeft, intRowHeight + CType((Me.mRowHeightGrid - Me.mFontHeightGrid) / 2, Integer), rcTextPrint.Width, Me.mFontHeightGrid)
                                rectfTextPrint = rectfText
                                g.DrawString(Me.GridPrintFieldGroupA(intTemp).Trim, fontSubTitle, Brushes.Black, rectfTextPrint, strFormatCtl) '标题

                            End If
                        End If
                    Next
                    For intTemp = Me.GridColCurrent To intColCurrent
                        ' An ungrouped column is drawn at the top with height 2 times
                        ' mRowHeightGrid. A grouped column is drawn one row lower with height
                        ' mRowHeightGrid.
                        rcText = New Rectangle(intRowLeft, CType(intRowHeight + Me.mRowHeightGrid * IIf(Len(Me.GridPrintFieldGroupA(intTemp)) = 0, 0, 1), Integer), Me.GridColumnPrintWidth(intTemp), CType(Me.mRowHeightGrid * IIf(Len(Me.GridPrintFieldGroupA(intTemp)) = 0, 2, 1), Integer))
                        rcTextPrint = rcText
                        g.DrawRectangle(SharpPenGridLine, rcTextPrint)
                        ' Centres the title in its cell. With a row height of 20 and a font height
                        ' of 12, an ungrouped title's top is at 20 - 12/2 = 14, the middle of a
                        ' 40-high cell. A grouped title's top is at 20 + 4 = 24.
                        rectfText = New RectangleF(intRowLeft, intRowHeight + Me.mRowHeightGrid + CType((Me.mRowHeightGrid - Me.mFontHeightGrid - Me.mRowHeightGrid * IIf(Len(Me.GridPrintFieldGroupA(intTemp)) = 0, 1, 0)) / 2, Integer), rcTextPrint.Width, Me.mFontHeightGrid)
                        rectfTextPrint = rectfText
                        g.DrawString(Me.GridPrintFieldTitleA(intTemp).Trim, fontSubTitle, Brushes.Black, rectfTextPrint, strFormatCtl) '标题
                        intRowLeft += Me.GridColumnPrintWidth(intTemp)
                    Next
                    ' Adds the extra header row used by grouped titles. The shared header row is
                    ' added below.
                    intRowHeight += Me.mRowHeightGrid
                Else
                    For intTemp = Me.GridColCurrent To intColCurrent
                        rcText = New Rectangle(intRowLeft, intRowHeight, Me.GridColumnPrintWidth(intTemp), Me.mRowHeightGrid)
                        rcTextPrint = rcText
                        g.DrawRectangle(SharpPenGridLine, rcTextPrint)
                        rectfText = New RectangleF(intRowLeft, intRowHeight + CType((Me.mRowHeightGrid - Me.mFontHeightGrid) / 2, Integer), rcTextPrint.Width, Me.mFontHeightGrid)
                        rectfTextPrint = rectfText
                        g.DrawString(Me.GridPrintFieldTitleA(intTemp).Trim, fontSubTitle, Brushes.Black, rectfTextPrint, strFormatCtl) '标题
                        intRowLeft = intRowLeft + Me.GridColumnPrintWidth(intTemp)
                    Next
                End If
                intRowHeight += Me.mRowHeightGrid
                '打印表格行列  
                ' The loop covers the page's whole block, so its last rows (where the 总计 row is
                ' moved) are drawn too.
                For iGridRow = 0 To Me.GridPrintRows - 2
                    ' Each page shows GridPrintRows - 1 data rows. With GridPrintRows = 21, page 2
                    ' (zero-based) starts at row 40.
                    Me.GridRowCurrent = Me.PageNumberCurrent * (Me.GridPrintRows - 1) + iGridRow
                    If Me.GridRowCurrent > rsTemp.Rows.Count - 1 Then Exit For
                    ' A blank filler row ends the page when filling is off. GridRowCurrent jumps
                    ' to the page's last row index so the advance step treats the page as
                    ' complete.
                    If Not bGridIsFillblank AndAlso rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "Z空行项" Then
                        Me.GridRowCurrent = Me.PageNumberCurrent * (Me.GridPrintRows - 1) + Me.GridPrintRows - 2
                        Exit For
                    End If
                    intRowLeft = intLeft

                    For intGridColumn = Me.GridColCurrent To intColCurrent
                        rcText = New Rectangle(intRowLeft, intRowHeight, Me.GridColumnPrintWidth(intGridColumn), Me.mRowHeightGrid)
                        rcTextPrint = rcText
                        g.DrawRectangle(SharpPenGridLine, rcTextPrint)
                        ' Rows whose kind ends in 计项, except 1统计项, get their bottom edge redrawn
                        ' with the border pen.
                        If rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() <> "1统计项" AndAlso rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString().EndsWith("计项") Then
                            g.DrawLine(SharpPenGridBorderLine, intRowLeft, intRowHeight + Me.mRowHeightGrid, intRowLeft + Me.GridColumnPrintWidth(intGridColumn), intRowHeight + Me.mRowHeightGrid)
                        End If

                        rectfText = New RectangleF(intRowLeft, intRowHeight + CType((Me.mRowHeightGrid - Me.mFontHeightGrid) / 2, Integer), rcTextPrint.Width, Me.mFontHeightGrid)
                        rectfTextPrint = rectfText
                        ' A wrap line (2折行项) that is not the page's first row gets its top edge
                        ' overdrawn in white. The line is inset by 0.5 at each end so the vertical
                        ' lines stay, and the row reads as a continuation of the one above.
                        If rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "2折行项" AndAlso iGridRow > 0 Then g.DrawLine(SharpPenGridNoLine, CSng(intRowLeft + 0.5), CSng(intRowHeight), CSng(intRowLeft + Me.GridColumnPrintWidth(intGridColumn) - 0.5), CSng(intRowHeight))

                        '设置对齐方式
                        If rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "2折行项" Then
                            strFormatCtl.Alignment = StringAlignment.Near
                        Else
                            If Me.GridColumnAlign(intGridColumn) = "居中" Then
                                strFormatCtl.Alignment = StringAlignment.Center '设置靠中对齐  
                            ElseIf Me.GridColumnAlign(intGridColumn) = "右对齐" Then
                                strFormatCtl.Alignment = StringAlignment.Far '设置靠右对齐  
                            Else
                                strFormatCtl.Alignment = StringAlignment.Near '默认靠左对齐  
                            End If
                        End If
                        strTemp = GetFieldValue(Me.GridColumnDataType(intGridColumn), Me.GridColumnDataDec(intGridColumn), Me.GridColumnIsFormat(intGridColumn), rsTemp.Rows(Me.GridRowCurrent)(Me.GridPrintFieldA(intGridColumn)).ToString())
                        ' For columns that suppress repeats, a value is printed only when it
                        ' differs from the last value recorded for that column.
                        If Me.GridColumnIsNoRowLine(intGridColumn) Then
                            intGridRow = Me.GridRowCurrent
                            ' A wrap line compares the value of its owning record, found by
                            ' walking back to the nearest detail or statistic row. The text drawn
                            ' is still the wrap line's own value.
                            If rsTemp.Rows(intGridRow)("C合计性质").ToString() = "2折行项" Then
                                Do
                                    strGridGroupValue = GetFieldValue(Me.GridColumnDataType(intGridColumn), Me.GridColumnDataDec(intGridColumn), Me.GridColumnIsFormat(intGridColumn), rsTemp.Rows(intGridRow)(Me.GridPrintFieldA(intGridColumn)).ToString())
                                    If rsTemp.Rows(intGridRow)("C合计性质").ToString() = "0明细项" OrElse rsTemp.Rows(intGridRow)("C合计性质").ToString() = "1统计项" Then Exit Do
                                    intGridRow -= 1
                                Loop
                            Else
                                strGridGroupValue = strTemp
                            End If
                            ' When values differ, the cell is printed. The value is recorded only
                            ' at a record's last line: the next row is not a wrap line and the
                            ' owning row lies on this page, or this is the table's last row. This
                            ' way every wrap line of a record still prints.
                            If strGridGroupValue <> GridColumnIsNoRowLineValue(intGridColumn) Then
                                g.DrawString(strTemp, Me.FontGrid, Brushes.Black, rectfTextPrint, strFormatCtl)

                                If rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "0明细项" OrElse rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "1统计项" OrElse rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "2折行项" Then

                                    If Me.GridRowCurrent < rsTemp.Rows.Count - 1 Then
                                        If rsTemp.Rows(Me.GridRowCurrent + 1)("C合计性质").ToString() <> "2折行项" AndAlso intGridRow >= Me.PageNumberCurrent * (Me.GridPrintRows - 1) Then GridColumnIsNoRowLineValue(intGridColumn) = strGridGroupValue
                                    Else
                                        GridColumnIsNoRowLineValue(intGridColumn) = strGridGroupValue '最后一行
                                    End If
                                End If
                            Else
                                ' When the value repeats, the top edge is whited out if this row
                                ' and the one above are detail, statistic or wrap rows. The cell
                                ' then merges with the cell above. The page's first row keeps its
                                ' edge.
                                If rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "0明细项" OrElse rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "1统计项" OrElse rsTemp.Rows(Me.GridRowCurrent)("C合计性质").ToString() = "2折行项" Then
                                    If iGridRow > 0 Then
                                        If rsTemp.Rows(Me.GridRowCurrent - 1)("C合计性质").ToString() = "0明细项" OrElse rsTemp.Rows(Me.GridRowCurrent - 1)("C合计性质").ToString() = "1统计项" OrElse rsTemp.Rows(Me.GridRowCurrent - 1)("C合计性质").ToString() = "2折行项" Then
                                            g.DrawLine(SharpPenGridNoLine, CSng(intRowLeft + 0.5), CSng(intRowHeight), CSng(intRowLeft + Me.GridColumnPrintWidth(intGridColumn) - 0.5), CSng(intRowHeight))
                                        End If
                                    End If
                                End If '确定画无线线
                            End If
                        Else
                            g.DrawString(strTemp, Me.FontGrid, Brushes.Black, rectfTextPrint, strFormatCtl)

                        End If
                        intRowLeft = intRowLeft + Me.GridColumnPrintWidth(intGridColumn)
                        '输出表格
                    Next intGridColumn
                    intRowHeight = intRowHeight + Me.mRowHeightGrid
                Next

                ' After a full loop, iGridRow is left one past the end, so it equals GridPrintRows
                ' - 1. After Exit For it equals the index of the row not drawn. Either way it is
                ' the number of rows drawn.
                iGridRowsPrinted = iGridRow

                '输出大写时 
                If Len(Me.mGridChineseField) > 0 Then
                    If Me.PageNumberCurrent + 1 = Me.PageNumberTotal Then

                        ' The width is that of the drawn columns. The box is Int(0.2 *
                        ' mRowHeightGrid) taller than a grid row.
                        rcText = New Rectangle(intLeft, intRowHeight, intRowLeft - intLeft, CType(Me.mRowHeightGrid + Int(Me.mRowHeightGrid * 0.2), Integer))
                        rcTextPrint = rcText
                        g.DrawRectangle(SharpPenGridBorderLine, rcTextPrint)
                        ' The text appears only on the first column slice of the page.
                        If Me.PageNumberPaginationCurrent + 1 = 1 Then
                            strFormatCtl.Alignment = StringAlignment.Near '设置标题靠左对齐  
                            rectfText = New RectangleF(intLeft, intRowHeight + CType((Me.mRowHeightGrid - Me.mFontHeightGrid) / 2 * 1.2, Integer), intRowLeft - intLeft, Me.mFontHeightGrid * 1.2)
                            rectfTextPrint = rectfText
                            g.DrawString(Me.GetSelectStyle(Me.mGridChineseField, Me.mGridSelectStyle, Me.mGridChineseField) & "合" & "计" & "大" & "写" & ": " & KHPublicLibrary.PublicString.KhToChineseCurrency(Me.GridChineseFieldNumber), fontTitle, Brushes.Black, rectfTextPrint, strFormatCtl)
                            ' When the total is not summed elsewhere, the same number is also
                            ' shown right-aligned in digits. It is formatted with the settings of
                            ' the column whose field name matches mGridChineseField.
                            If bGridIsSumTotal = False Then
                                strFormatCtl.Alignment = StringAlignment.Far '设置靠右对齐  
                                '取小写数字字段的下标 
                                For iTemp = 0 To Me.GridPrintFieldA.Length - 1
                                    If Me.GridPrintFieldA(iTemp) = Me.mGridChineseField Then Exit For
                                Next iTemp
                                strTemp = GetFieldValue(Me.GridColumnDataType(iTemp), Me.GridColumnDataDec(iTemp), Me.GridColumnIsFormat(iTemp), Me.GridChineseFieldNumber.ToString())
                                g.DrawString("小写: " & strTemp, fontTitle, Brushes.Black, rectfTextPrint, strFormatCtl)
                            End If
                        End If
                    End If
                    intRowHeight = CType(intRowHeight + Me.mRowHeightGrid + Int(Me.mRowHeightGrid * 0.2), Integer)
                End If

                intRowHeight = CType(intRowHeight + Me.RowSpaceGrid, Integer)

                '****************************************************************************** 
                '打印页脚 
                If Len(Me.PageFooter) > 0 Then
                    ' The footer either follows the drawn grid directly, or sits at a fixed
                    ' position computed as if the page were full. The fixed position keeps footers
                    ' level on short pages.
                    If PaperFooterIsNearGrid Then
                        intRowTop = intRowHeight
                    Else
                        ' The position is the grid top plus (GridPrintRows plus 1 when grouped)
                        ' rows, plus the 20 percent extra when an uppercase field is set, plus
                        ' RowSpaceGrid. With GridPrintRows 21, grouped, and rows of 20, that is
                        ' 440 plus RowSpaceGrid below intTop.
                        intRowTop = CType(intTop + (Me.GridPrintRows + IIf(Me.IsPrintFieldGroup, 1, 0)) * Me.mRowHeightGrid + IIf(Len(Me.mGridChineseField) > 0, Int(Me.mRowHeightGrid * 0.2), 0) + Me.RowSpaceGrid, Integer)
                    End If
                    iPageHeader = -1
                    ' Follows the same column layout and box rules as the header block, using
                    ' PageFooterA and the footer pen. intRowTop tracks the bottom of the current
                    ' footer row.
                    For intRowHeight = 0 To Me.PageFooterA.GetLength(0) - 1
                        If Val(Me.PageFooterA(intRowHeight, 2)) <> iPageHeader Then
                            intRowTop = CType(intRowTop + Val(Me.PageFooterA(intRowHeight, 3)), Integer)
                            iPageHeader = CType(Val(Me.PageFooterA(intRowHeight, 2)), Integer)
                        End If
                        If Me.GridColCurrent = 0 Then
                            rectfText = New RectangleF(intLeft + Val(Me.PageFooterA(intRowHeight, 4)), intRowTop - Val(Me.PageFooterA(intRowHeight, 3)) + CType((Val(Me.PageFooterA(intRowHeight, 3)) - Val(Me.PageFooterA(intRowHeight, 5))) / 2, Integer), Val(Me.PageFooterA(intRowHeight, 6)), Val(Me.PageFooterA(intRowHeight, 5)))
                            rectfTextPrint = rectfText
                            strFormatCtl.Alignment = StringAlignment.Near '设置靠左对齐  
                            g.DrawString(Me.PageFooterA(intRowHeight, 0), KHPublicLibrary.PublicString.KhStringToFont(Me.PageFooterA(intRowHeight, 1), "宋体,10.5"), Brushes.Black, rectfTextPrint, strFormatCtl)
                            ' 绘制矩形。 
                            If Val(Me.PageFooterA(intRowHeight, 7)) > 0 Then
                                If intRowHeight <> 0 AndAlso Val(Me.PageFooterA(intRowHeight, 2)) = Val(Me.PageFooterA(intRowHeight - 1, 2)) Then
                                    intRowLeft = CInt(CSng(Val(Me.PageFooterA(intRowHeight, 4))))
                                Else
                                    intRowLeft = 0
                                End If
                                '检查标尾列是否到了最后 
                                If intRowHeight = Me.PageFooterA.GetLength(0) - 1 OrElse Val(Me.PageFooterA(intRowHeight, 2)) <> Val(Me.PageFooterA(intRowHeight + 1, 2)) Then
                                    intRowWidth = Me.LabelPrintWidth - intRowLeft
                                Else
                                    intRowWidth = CInt(CSng(Val(Me.PageFooterA(intRowHeight, 6))))
                                End If
                                Me.PageFooterRowHeight = 0
                                iControl = 0
                                iTemp = intRowHeight
                                intTemp = -1
                                Do While iControl < Val(Me.PageFooterA(intRowHeight, 7))
                                    If Val(Me.PageFooterA(iTemp, 2)) <> intTemp Then
                                        Me.PageFooterRowHeight = CType(Me.PageFooterRowHeight + Val(Me.PageFooterA(iTemp, 3)), Integer)
                                        intTemp = CType(Val(Me.PageFooterA(iTemp, 2)), Integer)
                                        iControl += 1
                                    End If
                                    iTemp += 1
                                    If iTemp > Me.PageFooterA.GetLength(0) - 1 Then Exit Do
                                Loop
                                g.DrawRectangle(SharpPenFooterLine, intLeft + intRowLeft, CSng(intRowTop - Val(Me.PageFooterA(intRowHeight, 3))), intRowWidth, Me.PageFooterRowHeight)

                            End If
                        End If
                    Next intRowHeight
                End If

                ' The cell bottom plus 30 is the base from which the page number position is
                ' measured.
                intHeight += 30

                '绘制表格边框
                rcText = New Rectangle(intLeft, intTop, intRowLeft - intLeft, Me.mRowHeightGrid * (1 + IIf(Me.IsPrintFieldGroup, 1, 0)))

                rcTextPrint = rcText
                g.DrawRectangle(SharpPenGridBorderLine, rcTextPrint)

                rcText = New Rectangle(intLeft, intTop, intRowLeft - intLeft, Me.mRowHeightGrid * (iGridRowsPrinted + 1 + IIf(Me.IsPrintFieldGroup, 1, 0)))
                rcTextPrint = rcText
                g.DrawRectangle(SharpPenGridBorderLine, rcTextPrint)
                ' This is the running cell count divided by cells per sheet. With 2 slices per
                ' page, page 3, slice 1 and 4 cells per sheet, it is Int((6+1)/4) = 1.
                Me.PaperNumberCurrent = Int((Me.PageNumberCurrent * Me.PageNumberPagination + Me.PageNumberPaginationCurrent) / (Me.mPaperRows * Me.mPaperCols))
                '打印页号 
                If Me.PageIsNumber Then
                    strFormatCtl.Alignment = StringAlignment.Far '设置靠右对齐  
                    ' The page number moves up by one row for each unused data row, so it follows
                    ' a short grid. The 2 rather than 1 accounts for the uppercase row. With
                    ' GridPrintRows 21, no uppercase field and 10 rows drawn, it moves up 10 rows.
                    rectfText = New RectangleF(intLeft, CType(intHeight - (Me.GridPrintRows - IIf(Len(Me.mGridChineseField) > 0, 2, 1) - iGridRowsPrinted) * Me.mRowHeightGrid - CType(Me.mFontHeightFooter * 0.8, Integer), Single), intWidth, Me.mFontHeightFooter)
                    rectfTextPrint = rectfText
                    ' Gives 第N页/共M页, or 第N页之k/共M页 when a page is split into two or more slices.
                    g.DrawString("第" & Me.PageNumberCurrent + 1 & IIf(Me.PageNumberPagination < 2, "页", "页之" & (Me.PageNumberPaginationCurrent + 1)) & "/共" & Me.PageNumberTotal & "页", fontFooter, Brushes.Black, rectfTextPrint, strFormatCtl)
                End If

                '打印页边界线的  
                If Me.IsPreview AndAlso pdlg.Modal AndAlso Not Me.IsPrintToFile Then
                    rcText = New Rectangle(Me.MarginBoundsLeft, Me.MarginBoundsTop, Me.MarginBoundsRight - Me.MarginBoundsLeft, Me.MarginBoundsBottom - Me.MarginBoundsTop)

                    rcTextPrint = rcText
                    Dim fdp As Single() = {9, 3}

                    SharpPenMargin.DashPattern = fdp
                    g.DrawRectangle(SharpPenMargin, rcTextPrint)
                End If
                ' State advance after each cell. On the sheet's last cell with the last paper
                ' reached, nothing moves. Otherwise either the next page starts at column 0,
                ' or the next horizontal slice of the same page starts after intColCurrent.
                ' bHasMorePages becomes True only when the sheet's last cell was used and work
                ' remains.
                If i = Me.mPaperRows * Me.mPaperCols - 1 AndAlso Me.PaperNumberCurrent >= Me.PaperNumberEnd Then
                    '最后一个纸张且到了纸张编号的最后时 
                ElseIf intColCurrent >= Me.GridPrintFieldA.Length - 1 Then '处理下一页的栏位号 
                    Me.PageNumberCurrent += 1
                    Me.GridColCurrent = 0
                    Me.PageNumberPaginationCurrent = 0

                    ' All rows are done, so the loop stops. i is bumped so that it names the next
                    ' free cell.
                    If Me.GridRowCurrent >= rsTemp.DefaultView.Count - 1 Then
                        bHasMorePages = False
                        ' Exit For skips the loop's own increment, so this keeps i as the first
                        ' unused cell for PageNumberPaginationBegain.
                        i = i + 1 '使下次一下循环不再循环
                        Exit For
                    Else
                        If i = Me.mPaperRows * Me.mPaperCols - 1 Then
                            bHasMorePages = True
                        Else
                            bHasMorePages = False
                        End If
                    End If
                Else
                    ' The same page continues on the next cell with the columns after
                    ' intColCurrent. GridRowCurrent is recomputed from PageNumberCurrent, so the
                    ' rows repeat.
                    Me.PageNumberPaginationCurrent += 1
                    Me.GridColCurrent = intColCurrent + 1
                    If i = Me.mPaperRows * Me.mPaperCols - 1 Then
                        bHasMorePages = True
                    Else
                        bHasMorePages = False
                    End If
                End If
                rsTemp = Nothing
            Next
            ' This becomes the first unused cell of the sheet, or 0 when every cell was used. For
            ' example, finishing at cell 1 of 4 leaves 2.
            Me.PageNumberPaginationBegain = i Mod (Me.mPaperRows * Me.mPaperCols)
            ' In preview, or while this page name still has sheets, nothing more happens in this
            ' call. Otherwise the next page name starts.
            If IsPreview OrElse bHasMorePages Then Return bHasMorePages
            Me.PageNameCurrent += 1
            If Me.PageNameCurrent <= Me.PageNameA.Length - 1 Then
                ' The next name restarts at PaperNumberStart. The cell count is converted to a
                ' page and slice. With start 1, 4 cells and 3 slices per page, 4 gives page 1,
                ' slice 1.
                Me.PageNumberCurrent = Int((Me.PaperNumberStart * (Me.mPaperRows * Me.mPaperCols)) / Me.PageNumberPagination)
                Me.PageNumberPaginationCurrent = Me.PaperNumberStart * (Me.mPaperRows * Me.mPaperCols) Mod Me.PageNumberPagination
                ' One less than the page's first row, matching the +1 the subtitle lookup applies.
                Me.GridRowCurrent = Me.PageNumberCurrent * (Me.GridPrintRows - 1) - 1
                '计算首列的位置
                intRowLeft = 0
                iGridRowPageLeftStart = 0
                ' Recreates the slice start by packing columns greedily into LabelPrintWidth; each
                ' column that overflows opens the next slice. With widths 100, 150 and 200 and a
                ' width of 300, slice 1 begins at column 2.
                For i = 0 To Me.GridPrintFieldA.Length - 1
                    If iGridRowPageLeftStart = Me.PageNumberPaginationCurrent Then
                        Me.GridColCurrent = i
                        Exit For
                    Else
                        If intRowLeft + Me.GridColumnPrintWidth(i) > Me.LabelPrintWidth Then
                            iGridRowPageLeftStart += 1
                            If iGridRowPageLeftStart = Me.PageNumberPaginationCurrent Then
                                Me.GridColCurrent = i
                                Exit For
                            Else
                                intRowLeft = Me.GridColumnPrintWidth(i)
                            End If
                        Else
                            intRowLeft += Me.GridColumnPrintWidth(i)
                        End If
                    End If
                Next
                ' If this sheet already holds cells, the rest is filled at once with the next
                ' page name. The nested call's return value is not used, and bHasMorePages is then
                ' always True.
                If Me.PageNumberPaginationBegain > 0 Then PrintOut(g)
                ' After the cursors are reset for a new page name, the caller is always told more
                ' sheets follow.
                bHasMorePages = True
            End If
        Catch ex As Exception
            ' Errors are shown and not rethrown; the function then returns bHasMorePages as it
            ' stands.
            Windows.Forms.MessageBox.Show("打印过程发生错误,错误信息:" & ex.Message & ControlChars.Lf & ex.StackTrace, "打印", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
        ' If an exception occurred, this is the flag as set by the last completed step.
        Return bHasMorePages
    End Function

#End Region
End Class
